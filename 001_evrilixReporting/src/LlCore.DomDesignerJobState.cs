using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.IO;
using System.Text;
using evrilix.Reporting;
using evrilix.Reporting.Dom;
using evrilix.Reporting.Preview;
using Microsoft.Win32;

namespace evrilix.Reporting {
	/// <summary><para>Represents the ListLabel core.</para></summary>
	public sealed partial class LlCore : System.IDisposable {
		#region LlProject functions

		/// <summary>
		/// <para>Saves all project data to a project file.</para>
		/// </summary>
		/// <param name="projectFile"><para>Name of the file (including path) that shall be written to.</para></param>
		public void LlProjectSave(string projectFile) {
			if (StreamPropertyCache != null && !String.IsNullOrEmpty(projectFile)) {
				throw new LL_InvalidOperation_Exception("Cannot change file name when using a stream as input.");
			}

			int result = 0;
			string projectFileToWrite = StreamPropertyCache != null && !String.IsNullOrEmpty(StreamPropertyCache.ProjectFile) ? StreamPropertyCache.ProjectFile : projectFile;
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					result = NativeMethods.LlProjectSave32(_hJob, projectFileToWrite);
					break;

				case ProcessType.pt64Bit:
					result = NativeMethods.LlProjectSave64(_hJob, projectFileToWrite);
					break;

				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}

			if (StreamPropertyCache != null) {
				if (!String.IsNullOrEmpty(StreamPropertyCache.ProjectFile)) {
					StreamSerializationHelper.FileToStream(StreamPropertyCache.ProjectFile, StreamPropertyCache.ProjectStream, false);
				}

				if (!String.IsNullOrEmpty(StreamPropertyCache.PrinterSettingsFile)) {
					StreamSerializationHelper.FileToStream(StreamPropertyCache.PrinterSettingsFile, StreamPropertyCache.PrinterSettingsStream, false);
				}
			}

			LLException.CheckReturn(result);
		}

		/// <summary>
		/// <para>Saves all project data into a copy of the project file.</para>
		/// </summary>
		/// <param name="projectFile"><para>Name of the project file (including path) that shall be written to.</para></param>
		public void LlProjectSaveCopyAs(string projectFile) {
			int result = 0;
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					result = NativeMethods.LlProjectSaveCopyAs32(_hJob, projectFile);
					break;

				case ProcessType.pt64Bit:
					result = NativeMethods.LlProjectSaveCopyAs64(_hJob, projectFile);
					break;

				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}

			LLException.CheckReturn(result);
		}

		/// <summary>
		/// <para>Closes an opened project file, independent of the fact that the file was opened appending or creating.</para>
		/// </summary>
		public void LlProjectClose() {
			int result = 0;
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					result = NativeMethods.LlProjectClose32(_hJob);
					break;

				case ProcessType.pt64Bit:
					result = NativeMethods.LlProjectClose64(_hJob);
					break;

				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}

			if (m_Parent != null) m_Parent.RemoveLLXBase(true);

			if (StreamPropertyCache != null) {
				var search = Path.ChangeExtension(StreamPropertyCache.ProjectFile, "*");
				var files = Directory.GetFiles(Path.GetDirectoryName(search), Path.GetFileName(search));
				foreach (var file in files) {
					File.Delete(file);
				}

				StreamPropertyCache = null;
			}

			DomActive = false;

			LLException.CheckReturn(result);
		}
		#endregion

		#region LlDom functions

		/// <summary>
		/// <para>Returns the handle of the object that was addressed last with a special method or property.</para>
		/// </summary>
		/// <param name="level"><para>The level (<see cref="T:evrilix.Reporting.Dom.LlDomCurrentObjectLevel"/>) of the object that shall be returned.</para></param>
		/// <returns><para>The handle of the current object.</para></returns>
		internal IntPtr LlDomGetCurrentObject(LlDomCurrentObjectLevel level) {
			IntPtr domObject = IntPtr.Zero;
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlDomGetCurrentObject32(_hJob, (int)level, ref domObject));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlDomGetCurrentObject64(_hJob, (int)level, ref domObject));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}

			return domObject;
		}

		/// <summary>
		/// <para>Returns the handle of the project of the objectModel.</para>
		/// </summary>
		/// <returns><para>The handle of the project.</para></returns>
		internal IntPtr LlDomGetProject() {
			IntPtr domObject = IntPtr.Zero;
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlDomGetProject32(_hJob, ref domObject));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlDomGetProject64(_hJob, ref domObject));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}

			return domObject;
		}

		/// <summary>
		/// <para>Returns the value of a property.</para>
		/// </summary>
		/// <param name="domObject"><para>Handle of the object for which the property shall be returned.</para></param>
		/// <param name="propertyName"><para>Name of the requested property.</para></param>
		/// <param name="throwException"><para>TRUE (default), if an error in List & Label shall require the method to throw an exception. FALSE, if the method shall not throw an exception and simply return an empty string instead.</para></param>
		/// <returns><para>The value of the requested property or an empty string.</para></returns>
		internal static string LlDomGetProperty(IntPtr domObject, string propertyName, bool throwException = true) {
			object objValue = new object();
			int result = 0;
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					result = NativeMethods.LlDomGetPropertyV32(domObject, propertyName, ref objValue);
					break;
				case ProcessType.pt64Bit:
					result = NativeMethods.LlDomGetPropertyV64(domObject, propertyName, ref objValue);
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}

			if (result < 0) {
				if (throwException) {
					LLException.CheckReturn(result);
				} else {
					return String.Empty;
				}
			}

			if (objValue == null) {
				return "";
			}
			return objValue.ToString();
		}

		/// <summary>
		/// <para>Returns a bool, indicating whether an optional object such as the designer preview control exists or not.</para>
		/// </summary>
		/// <param name="domObject"><para>Handle of the object for which the optional child shall be checked.</para></param>
		/// <param name="objectName"><para>Name of the optional object.</para></param>
		/// <returns><para>TRUE in case the object exists, FALSE otherwise.</para></returns>
		internal static bool ObjectExists(IntPtr domObject, string objectName) {
			IntPtr objObject = IntPtr.Zero;
			int result;
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					result = NativeMethods.LlDomGetObject32(domObject, objectName, ref objObject);
					break;
				case ProcessType.pt64Bit:
					result = NativeMethods.LlDomGetObject64(domObject, objectName, ref objObject);
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}

			return (result >= 0);
		}

		/// <summary>
		/// <para>Returns a bool value indicating whether a property exists.</para>
		/// </summary>
		/// <param name="domObject"><para>Handle of the object for which the property shall be checked.</para></param>
		/// <param name="propertyName"><para>Name of the queried property.</para></param>
		/// <returns><para>TRUE in case property exists, FALSE otherwise.</para></returns>
		internal static bool PropertyExists(IntPtr domObject, string propertyName) {
			int result;
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					result = NativeMethods.LlDomGetProperty32(domObject, propertyName, null, 0);
					break;
				case ProcessType.pt64Bit:
					result = NativeMethods.LlDomGetProperty64(domObject, propertyName, null, 0);
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}

			return (result >= 0);
		}

		/// <summary>
		/// <para>Sets a property of the ObjectModel.</para>
		/// </summary>
		/// <param name="domObject"><para>Handle of the object for which the property shall be set.</para></param>
		/// <param name="propertyName"><para>Name of the property that shall be set.</para></param>
		/// <param name="propertyValue"><para>New value of the property.</para></param>
		internal static void LlDomSetProperty(IntPtr domObject, string propertyName, string propertyValue) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlDomSetProperty32(domObject, propertyName, propertyValue));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlDomSetProperty64(domObject, propertyName, propertyValue));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

		/// <summary>
		/// <para>Returns the handle of an object.</para>
		/// </summary>
		/// <param name="domObject"><para>Handle of the object whose child shall be returned.</para></param>
		/// <param name="objectName"><para>Name of the desired object.</para></param>
		/// <param name="throwException"><para>TRUE (default), if an error in List & Label shall require the method to throw an exception. FALSE, if the method shall not throw an exception and return a zero handle instead.</para></param>
		/// <returns><para>The handle of the desired object.</para></returns>
		internal static IntPtr LlDomGetObject(IntPtr domObject, string objectName, bool throwException = true) {
			IntPtr objObject = IntPtr.Zero;
			int result = 0;
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					result = NativeMethods.LlDomGetObject32(domObject, objectName, ref objObject);
					break;
				case ProcessType.pt64Bit:
					result = NativeMethods.LlDomGetObject64(domObject, objectName, ref objObject);
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}

			if (result < 0) {
				if (throwException) {
					LLException.CheckReturn(result);
				} else {
					return IntPtr.Zero;
				}
			}

			return objObject;
		}

		/// <summary>
		/// <para>Returns the number of object children.</para>
		/// </summary>
		/// <param name="domObject"><para>Handle of the parent object.</para></param>
		/// <returns><para>Number of child objects.</para></returns>
		internal static int LlDomGetSubObjectCount(IntPtr domObject) {
			int count = 0;
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlDomGetSubObjectCount32(domObject, ref count));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlDomGetSubObjectCount64(domObject, ref count));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}

			return count;
		}

		/// <summary>
		/// <para>Returns the handle of an object child.</para>
		/// </summary>
		/// <param name="domObject"><para>Handle of the object whose child shall be returned.</para></param>
		/// <param name="index"><para>The child index.</para></param>
		/// <returns><para>The handle of the object child.</para></returns>
		internal static IntPtr LlDomGetSubObject(IntPtr domObject, int index) {
			IntPtr objObject = IntPtr.Zero;
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlDomGetSubObject32(domObject, index, ref objObject));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlDomGetSubObject64(domObject, index, ref objObject));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}

			return objObject;
		}

		/// <summary>
		/// <para>Creates a new object child.</para>
		/// </summary>
		/// <param name="domObject"><para>Handle of the object whose child will be created.</para></param>
		/// <param name="index"><para>Index of the child that will be created (or -1 to append at the end) </para></param>
		/// <param name="objectType">
		///  <para>Child type</para>
		///  <list type="bullet">
		///   <item>For multiselect objects:<br/>outside: Outside object<br/>below: Below-Group object<br/>header: Group header object<br/>footer: Group footer object<br/>reportheader: Report header object<br/>reportfooter: Report footer object<br/>list: List object<br/>select: Select object</item>
		///   <item>For report objects:<br/>section: Section object<br/>header: Group header object<br/>footer: Group footer object<br/>debug: Debug window object<br/>crosstab: Crosstab object</item>
		///   <item>For section objects:<br/>borderline: Line object<br/>box: Box object<br/>variable: Variable object<br/>label: Label object<br/>field: Field object<br/>layout: Layout/Form object<br/>reference: Picture from the DDIs<br/>image: Image object<br/>drawing: Drawing object<br/>node: Node object (for example for X-schemas)<br/>addin: Add-In event<br/>insertion: Insertion object<br/>section: Subsection</item>
		///   <item>For subsection objects:<br/>borderline: Line object<br/>box: Box object<br/>poly: Polygon object<br/>variable: Variable object<br/>label: Label object<br/>field: Field object<br/>layout: Layout/Form object<br/>reference: Picture from the DDIs<br/>image: Image object<br/>drawing: Drawing object<br/>node: Node object (for example for X-schemas)<br/>addin: Add-In event<br/>insertion: Insertion object<br/>textblock: textblock</item>
		///   <item>For polygon objects:<br/>point: Polygon point object<br/>control: Control object, which defines the relative position</item>
		///   <item>For crosstab objects:<br/>dimension: Dimension object<br/>aggregate: Aggregate object<br/>postcalculation: Post calculation object </item>
		///   <item>For clause objects:<br/>sortorder: Sort order object<br/>addin: Add-In event object<br/>eventaddin: Event-Add-In event object<br/>keyfield: Key-Field object</item>
		///  </list>
		/// </param>
		/// <returns><para>The handle of the new object child.</para></returns>
		internal static IntPtr LlDomCreateSubObject(IntPtr domObject, int index, string objectType) {
			IntPtr objObject = IntPtr.Zero;
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlDomCreateSubObject32(domObject, index, objectType, ref objObject));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlDomCreateSubObject64(domObject, index, objectType, ref objObject));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}

			return objObject;
		}

		/// <summary>
		/// <para>Deletes an object child.</para>
		/// </summary>
		/// <param name="domObject"><para>Handle of the object whose child shall be deleted.</para></param>
		/// <param name="index"><para>Child index.</para></param>
		internal static void LlDomDeleteSubObject(IntPtr domObject, int index) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlDomDeleteSubObject32(domObject, index));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlDomDeleteSubObject64(domObject, index));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

		/// <summary>
		/// <para>Renders an object into a new temporary file.</para>
		/// </summary>
		/// <param name="domObject"><para>Handle of the object that will be rendered.</para></param>
		/// <param name="fileName"><para>Target file name.</para></param>
		internal static void LlDomRenderObject(IntPtr domObject, string fileName) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlDomRenderObject32(domObject, fileName));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlDomRenderObject64(domObject, fileName));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

		/// <summary>
		/// <para>Moves an object child.</para>
		/// </summary>
		/// <param name="domObject"><para>Handle of the object whose child will be moved.</para></param>
		/// <param name="position"><para>Source index of the child</para></param>
		/// <param name="delta"><para>Number of positions to move the child object (negative means toward the front)</para></param>
		internal static void LlDomMoveSubObject(IntPtr domObject, int position, int delta) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlDomMoveSubObject32(domObject, position, delta));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlDomMoveSubObject64(domObject, position, delta));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}
		#endregion

		#region LLDesigner functions
		/// <summary>
		/// <para>Defines the preview control for the designer.</para>
		/// </summary>
		/// <param name="controlHandle"><para>Handle of the preview control.</para></param>
		/// <param name="flags"><para>1 = List &amp; Label displays an Unblended frame with highlighting behind the cells which are involved in defining the contents of a highlighted text field (or cell).</para></param>
		public void LlAssociatePreviewControl(IntPtr controlHandle, int flags) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlAssociatePreviewControl32(_hJob, controlHandle, flags));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlAssociatePreviewControl64(_hJob, controlHandle, flags));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}
		#endregion

		#region Utilities functions
		/// <summary>
		/// <para>Returns the error message of an error code.</para>
		/// </summary>
		/// <param name="errorCode"><para>Code of error whose error message shall be returned.</para></param>
		/// <returns><para>Returns the error text.</para></returns>
		public static string LlGetErrortext(int errorCode) {
			StringBuilder buffer = new StringBuilder(DefaultBufferSize);
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlGetErrortext32(errorCode, buffer, buffer.Capacity));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlGetErrortext64(errorCode, buffer, buffer.Capacity));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}

			return buffer.ToString();
		}
		#endregion

		#region LLDesigner functions
		/// <summary>
		/// <para>Triggers a command id in the designer.</para>
		/// </summary>
		/// <param name="menuId"><para>The menu id to be executed (see designer commands in the reference guide).</para></param>
		internal void LlDesignerInvokeAction(int menuId) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlDesignerInvokeAction32(this._hJob, menuId));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlDesignerInvokeAction64(this._hJob, menuId));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

		/// <summary>
		/// <para>Refreshes the designer’s open project.</para>
		/// </summary>
		internal void LlDesignerRefreshWorkspace() {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlDesignerRefreshWorkspace32(this._hJob));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlDesignerRefreshWorkspace64(this._hJob));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

		/// <summary>
		/// <para>Trigger the File &gt; Open command in the designer and lets the user decide what to do.</para>
		/// </summary>
		/// <param name="fileName"><para>Full path to the file that shall be opened, including file name.</para></param>
		/// <param name="flags"><para>Optional flag governing the behavior of the designer. Currently 0.</para></param>
		/// <returns><para>FALSE in case an error occurred, TRUE otherwise.</para></returns>
		internal bool LlDesignerFileOpen(string fileName, int flags) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					try {
						LLException.CheckReturn(NativeMethods.LlDesignerFileOpen32(this._hJob, fileName, flags));
						return true;
					} catch (LL_Expression_Exception) {
						return false;
					}

				case ProcessType.pt64Bit:
					try {
						LLException.CheckReturn(NativeMethods.LlDesignerFileOpen64(this._hJob, fileName, flags));
						return true;
					} catch (LL_Expression_Exception) {
						return false;
					}

				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

		/// <summary>
		/// <para>Triggers the File &gt; Save or File &gt; SaveAs commands in the designer.</para>
		/// </summary>
		/// <param name="flags"><para>LL_SAVE flag controlling the underlying command.</para></param>
		internal void LlDesignerFileSave(int flags) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlDesignerFileSave32(this._hJob, flags));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlDesignerFileSave64(this._hJob, flags));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

		/// <summary>
		/// <para>Registers a new designer action for odd association with a menu item and command id.</para>
		/// </summary>
		/// <param name="actionID"><para>The identifier for the new command (must be larger than LL_MENU_USERCOMMMAND).</para></param>
		/// <param name="flags"><para>Must be 0 or LL_ACTIONFLAG_ADDTORUNTIMETOOLBAR. In the latter case the action will show up in the toolbar on available (supported by XPTable).</para></param>
		/// <param name="menuText"><para>Menu text for the action.</para></param>
		/// <param name="menuHierarchy"><para>Path to the menu item. Use menu separators (_) to delimit the nesting (for example &quot;Additional_Default_New command&quot;) or 0 for the first level.</para></param>
		/// <param name="tooltipText"><para>Tooltip text, if tooltips are available and the action is be part of the toolbar.</para></param>
		/// <param name="iconId"><para>The ID of a List &amp; Label bitmap resource, such as LL_IMAGE_GLOBEBLUE16.</para></param>
		/// <param name="voidPointer"><para>Custom data which is passed on to the user application for query and triggering.</para></param>
		internal void LlDesignerAddAction(int actionID, int flags, string menuText, string menuHierarchy, string tooltipText, int iconId, IntPtr voidPointer) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlDesignerAddAction32(this._hJob, actionID, flags, menuText, menuHierarchy, tooltipText, iconId, voidPointer));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlDesignerAddAction64(this._hJob, actionID, flags, menuText, menuHierarchy, tooltipText, iconId, voidPointer));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

		/// <summary>
		/// <para>Sets an option character string.</para>
		/// </summary>
		/// <param name="option"><para>Option ID (See LL_OPTION_... constants).</para></param>
		/// <param name="value"><para>New setting.</para></param>
		internal void LlDesignerSetOptionString(int option, string value) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlDesignerSetOptionString32(this._hJob, option, value));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlDesignerSetOptionString64(this._hJob, option, value));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

		/// <summary>
		/// <para>Reads an option character string.</para>
		/// </summary>
		/// <param name="option"><para>Option ID (See LL_OPTION_... constants or the manual).</para></param>
		/// <returns><para>Depending on the option, the currently chosen setting.</para></returns>
		internal string LlDesignerGetOptionString(int option) {
			var buffer = new StringBuilder(DefaultBufferSize);
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit: {
						int ret = NativeMethods.LlDesignerGetOptionString32(this._hJob, option, buffer, buffer.Capacity);
						if (ret == -44) {
							buffer = new StringBuilder(NativeMethods.LlDesignerGetOptionString32(this._hJob, option, null, 0));
							LLException.CheckReturn(NativeMethods.LlDesignerGetOptionString32(this._hJob, option, buffer, buffer.Capacity));
						}
						else {
							LLException.CheckReturn(ret);
						}

						break;
					}
				case ProcessType.pt64Bit: {
						int ret = NativeMethods.LlDesignerGetOptionString64(this._hJob, option, buffer, buffer.Capacity);
						if (ret == -44) {
							buffer = new StringBuilder(NativeMethods.LlDesignerGetOptionString64(this._hJob, option, null, 0));
							LLException.CheckReturn(NativeMethods.LlDesignerGetOptionString64(this._hJob, option, buffer, buffer.Capacity));
						}
						else {
							LLException.CheckReturn(ret);
						}

						break;
					}
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}

			return buffer.ToString();
		}
		#endregion

		#region Utils functions
		/// <summary>
		/// <para>Returns an internal resource string.</para>
		/// </summary>
		/// <param name="resourceID"><para>Id of the resource string.</para></param>
		/// <returns><para>The resource string.</para></returns>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public string LlUtilsGetResourceString(int resourceID) {
			StringBuilder buffer = new StringBuilder(DefaultBufferSize);
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit: {
						int ret = NativeMethods.LlUtilsGetResourceString32(this._hJob, resourceID, buffer, buffer.Capacity);
						if (ret == -44) {
							buffer = new StringBuilder(NativeMethods.LlUtilsGetResourceString32(this._hJob, resourceID, null, 0));
							LLException.CheckReturn(NativeMethods.LlUtilsGetResourceString32(this._hJob, resourceID, buffer, buffer.Capacity));
						}
						else {
							LLException.CheckReturn(ret);
						}

						break;
					}
				case ProcessType.pt64Bit: {
						int ret = NativeMethods.LlUtilsGetResourceString64(this._hJob, resourceID, buffer, buffer.Capacity);
						if (ret == -44) {
							buffer = new StringBuilder(NativeMethods.LlUtilsGetResourceString64(this._hJob, resourceID, null, 0));
							LLException.CheckReturn(NativeMethods.LlUtilsGetResourceString64(this._hJob, resourceID, buffer, buffer.Capacity));
						}
						else {
							LLException.CheckReturn(ret);
						}

						break;
					}
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}

			return buffer.ToString();
		}
		#endregion

		internal string LlGetProjectParameter(string projectFile, string parameter) {
			var buffer = new StringBuilder(DefaultBufferSize);

			switch (CurrentProcessType) {
				case ProcessType.pt32Bit: {
						int ret = NativeMethods.LlGetProjectParameter32(this._hJob, projectFile, parameter, buffer, buffer.Capacity);
						if (ret == -44) {
							buffer = new StringBuilder(NativeMethods.LlGetProjectParameter32(this._hJob, projectFile, parameter, null, 0));
							LLException.CheckReturn(NativeMethods.LlGetProjectParameter32(this._hJob, projectFile, parameter, buffer, buffer.Capacity));
						}
						else {
							LLException.CheckReturn(ret);
						}

						break;
					}
				case ProcessType.pt64Bit: {
						int ret = NativeMethods.LlGetProjectParameter64(this._hJob, projectFile, parameter, buffer, buffer.Capacity);
						if (ret == -44) {
							buffer = new StringBuilder(NativeMethods.LlGetProjectParameter64(this._hJob, projectFile, parameter, null, 0));
							LLException.CheckReturn(NativeMethods.LlGetProjectParameter64(this._hJob, projectFile, parameter, buffer, buffer.Capacity));
						}
						else {
							LLException.CheckReturn(ret);
						}

						break;
					}
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}

			return buffer.ToString();
		}

		/// <summary>
		/// <para>Converts a BLOB to string.</para>
		/// </summary>
		/// <param name="start"><para>Pointer to the start address of the BLOB.</para></param>
		/// <param name="size"><para>Size of the BLOB in bytes.</para></param>
		/// <param name="withCompression"><para>True, if compression should be enabled or false, otherwise.</para></param>
		/// <returns><para>A string representing the converted BLOB which was sent to a stream.</para></returns>
		internal static string LlConvertBLOBToString(IntPtr start, int size, bool withCompression) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					var buffer32 = new StringBuilder(NativeMethods.LlConvertBLOBToString32(start, size, null, 0, withCompression));
					LLException.CheckReturn(NativeMethods.LlConvertBLOBToString32(start, size, buffer32, buffer32.Capacity, withCompression));
					return buffer32.ToString();
				case ProcessType.pt64Bit:
					var buffer64 = new StringBuilder(NativeMethods.LlConvertBLOBToString64(start, size, null, 0, withCompression));
					LLException.CheckReturn(NativeMethods.LlConvertBLOBToString64(start, size, buffer64, buffer64.Capacity, withCompression));
					return buffer64.ToString();
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

		/// <summary>
		/// <para>Converts a string to a BLOB.</para>
		/// </summary>
		/// <param name="text"><para>String to be converted.</para></param>
		/// <param name="handle"><para>A pointer to the memory where the BLOB should be written to.</para></param>
		/// <param name="size"><para>Buffer to store the BLOB.</para></param>
		/// <returns><para>A pointer to the converted data.</para></returns>
		internal static IntPtr LlConvertStringToBLOB(string text, IntPtr handle, int size) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlConvertStringToBLOB32(text, handle, size));
					return handle;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlConvertStringToBLOB64(text, handle, size));
					return handle;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

		/// <summary>
		/// <para>Converts a string to a BLOB.</para>
		/// </summary>
		/// <param name="text"><para>String to be converted.</para></param>
		/// <param name="handle"><para>A pointer to the memory where the BLOB should be written to. This memory needs to be allocated before by calling GlobalAlloc.</para></param>
		/// <returns><para>The size of the converted BLOB.</para></returns>
		internal static int LlConvertStringToHGlobal(string text, ref IntPtr handle) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					return NativeMethods.LlConvertStringToHGlobal32(text, ref handle);
				case ProcessType.pt64Bit:
					return NativeMethods.LlConvertStringToHGlobal64(text, ref handle);
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

		/// <summary>
		/// <para>Creates a temporary Unicode file and copies a string containing the BLOB to it.</para>
		/// </summary>
		/// <param name="prefix"><para>File name portion before the counting number (up to three characters). May be zero to count the tempfiles through all attached session jobs.</para></param>
		/// <param name="fileExtension"><para>File name portion after the count - should start with a period.</para></param>
		/// <param name="options"><para>Search options, may currently only be 0.</para></param>
		/// <returns><para>Name of a new filename, including the path.</para></returns>
		internal static string LlGetTempFileName(string prefix, string fileExtension, int options) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					var filename32 = new StringBuilder(1024);
					LLException.CheckReturn(NativeMethods.LlGetTempFileName32(prefix, fileExtension, filename32, filename32.Capacity, options));
					return filename32.ToString();
				case ProcessType.pt64Bit:
					var filename64 = new StringBuilder(1024);
					LLException.CheckReturn(NativeMethods.LlGetTempFileName64(prefix, fileExtension, filename64, filename64.Capacity, options));
					return filename64.ToString();
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

		#region dictionary
		/// <summary>
		/// <para>Selects a LCID in LLDICT.DDI for localization.</para>
		/// </summary>
		/// <param name="LCID"><para>LCID for localization in LLDICT.DDI.</para></param>
		/// <returns><para>LCID or LL_DICTIONARY_ERROR, in case the specified LCID cannot be found in LLDICT.DDI.</para></returns>
		internal int LlLocAddDesignLCID(int LCID) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					return NativeMethods.LlLocAddDesignLCID32(_hJob, LCID);
				case ProcessType.pt64Bit:
					return NativeMethods.LlLocAddDesignLCID64(_hJob, LCID);
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

		/// <summary>
		/// <para>Adds or redefines translations to the native application’s translation dictionary.</para>
		/// </summary>
		/// <param name="LCID"><para>Language id refering to LLDICT.DDI. If it cannot be found, LL_DICTIONARY_ERROR is returned. This parameter can be 0 however, meaning that no entries have been added up to this point. This means the internal id is kept.</para></param>
		/// <param name="pszKey"><para>Phrase for translation.</para></param>
		/// <param name="pszValue"><para>Phrase translated in the specified language. For modification source texts as well as old target texts must be identical.</para></param>
		/// <param name="nType"><para>Type of the translation: direct strings use LL_DICTIONARY_DIRECTENTRY, translations reference by identifier use LL_DICTIONARY_INDIRECTENTRY to map the identifier.</para></param>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public int LlLocAddDictionaryEntry(int LCID, string pszKey, string pszValue, LlDictionaryType nType) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					return NativeMethods.LlLocAddDictionaryEntry32(_hJob, LCID, pszKey, pszValue, (int)nType);
				case ProcessType.pt64Bit:
					return NativeMethods.LlLocAddDictionaryEntry64(_hJob, LCID, pszKey, pszValue, (int)nType);
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}
		#endregion

		/// <summary>
		/// <para>Retrieves the last active LicenseType from List and Label.</para>
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public LicenseType LicenseType { get { return (LicenseType)(int)LlGetOption(184); } }

		internal bool IsSubscriptionVersion {
			get {
				var copy = LicenseType;
				if ((copy & (LicenseType.NoCheck)) == (LicenseType.NoCheck)) {
					return true;
				}

				copy &= LicenseType.VersionMask;

				m_Parent.Logger.Info(LogCategory.Licensing, "LicenseType returned " + copy.ToString());
				switch (copy) {
					case LicenseType.Enterprise: return true;
					case LicenseType.Professional: return true;
					case LicenseType.Trial: return true;
					default: return false;
				}
			}
		}

		/// <summary>Gets whether the HighDpi Scaling needs to be handled manually in pre-draw callbacks (Advanced)</summary>
		/// <remarks>
		/// Automatic scaling and interactive preview perform screen scaling of LL drawings automatically.
		/// This scaling must be taken into account by user code that does custom drawing in pre-draw callbacks. This category includes:
		/// * Drawing with DrawCanvas methods in pre-draw callbacks (all DrawingType callbacks)
		/// * Calling CallbackInfoResult.Image with the image containing a rendered version of the object
		/// </remarks>
		internal bool NeedsScalingInCallback {
			get { return (int)LlGetOption(16) >= 2; }
		}

		internal static bool IsDeveloperMachine() {
			var isDevMachine = false;
			var key = Registry.CurrentUser.CreateSubKey("Software\\evrilix\\CMBTLL");
            if (!String.IsNullOrEmpty(key.GetValue("LL28SampleDir", "").ToString()))
				isDevMachine = true;

			return isDevMachine;
		}

		internal HashSet<string> PassedTables { get { return _passedTables; } }

		internal HashSet<string> SuppressedTables { get { return _suppressedTables; } }

		internal HashSet<string> PassedRelations { get { return _passedRelations; } }

		internal void CleanUpDataStructure() {
			LlDbAddTable(null);
			PassedTables.Clear();
			SuppressedTables.Clear();
			PassedRelations.Clear();
			_usedTables = null;
		}

		internal IList<String> GetUsedTables() {
			if (String.IsNullOrEmpty(FileNamePendingPrint))
				return null;
			if (this._usedTables == null) {
				try {
					this._usedTables = new List<string>(LlGetUsedIdentifiers(FileNamePendingPrint, LlIdentifierType.Tables, true));
				} catch (ListLabelException) { }
			}

			return this._usedTables;
		}

		#region LlJobState functions
		/// <summary>
		/// <para>Saves the state of the project as a binary state to a stream.</para>
		/// </summary>
		/// <param name="stream"><para>An output stream.</para></param>
		/// <param name="packed"><para>True to store in a packed form (zlib-style), false otherwise.</para></param>
		/// <param name="flags"><para>Combination of LLJOBSTATEFLAG flags.</para></param>
		public void LlJobStateSave(Stream stream, bool packed, JobStateFlags flags) {
			LlJobStateSave(stream, packed, (int)flags);
		}

		/// <summary>
		/// <para>Saves the state of the project as a binary state to a stream.</para>
		/// </summary>
		/// <param name="stream"><para>An output stream.</para></param>
		/// <param name="packed"><para>True to store in a packed form (zlib-style), false otherwise.</para></param>
		/// <param name="flags"><para>Combination of LLJOBSTATEFLAG flags.</para></param>
		public void LlJobStateSave(Stream stream, bool packed, int flags = 63) {
			InitDataSourceEtc();

			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlJobStateSave32(this._hJob, new StreamWrapper(stream), (uint)flags, packed));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlJobStateSave64(this._hJob, new StreamWrapper(stream), (uint)flags, packed));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}

			if (m_Parent != null) m_Parent.RemoveLLXBase(true);
		}

		/// <summary>
		/// <para>Restores a previously saved state to a project.</para>
		/// </summary>
		/// <param name="stream"><para>An input stream.</para></param>
		/// <param name="flags"><para>Combination of LLJOBSTATEFLAG flags.</para></param>
		public void LlJobStateRestore(Stream stream, JobStateFlags flags) {
			LlJobStateRestore(stream, (int)flags);
		}

		/// <summary>
		/// <para>Restores a previously saved state to a project.</para>
		/// </summary>
		/// <param name="stream"><para>An input stream.</para></param>
		/// <param name="flags"><para>Combination of LLJOBSTATEFLAG flags.</para></param>
		public void LlJobStateRestore(Stream stream, int flags = 63) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlJobStateRestore32(this._hJob, new StreamWrapper(stream), (uint)flags));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlJobStateRestore64(this._hJob, new StreamWrapper(stream), (uint)flags));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}
		#endregion

		#region SR functions

		internal void LlTriggerExport(int sessionHandle, string reportId, string exportFormat, int flags) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlSRTriggerExport32(this._hJob, sessionHandle, reportId, exportFormat, (uint)flags));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlSRTriggerExport64(this._hJob, sessionHandle, reportId, exportFormat, (uint)flags));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}
		#endregion

		#region designer functions

		/// <summary>
		/// <para>Calls LlDesignerTriggerJobInUIThreadCB() in the application process which initiated the LlJob.</para>
		/// </summary>
		/// <param name="nUserData"><para>User Data</para></param>
		public void LlDesignerTriggerJobInUIThread(int nUserData) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlDesignerTriggerJobInUIThread32(this._hJob, nUserData));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlDesignerTriggerJobInUIThread64(this._hJob, nUserData));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

		/// <summary>
		/// <para>Calls a User-GUI message box method with passed styles to display or quit the active List and Label Designer window.</para>
		/// </summary>
		/// <param name="title"><para>The message box title bar.</para></param>
		/// <param name="message"><para>The message text.</para></param>
		/// <param name="flags"><para>Informs what type of message box should be displayed. Read about notification message box styles in List and Label Programming Macros Reference Guide</para></param>
		public void LlDesignerShowMessage(string title, string message, int flags) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlDesignerShowMessage32(this._hJob, title, message, (uint)flags));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlDesignerShowMessage64(this._hJob, title, message, (uint)flags));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}
		#endregion

		#region translation functions
		/// <summary>
		/// <para>Translates a List and Label expression into a host language expression.</para>
		/// </summary>
		/// <param name="expression">Expression.</param>
		/// <param name="filter">Translated expression.</param>
		/// <param name="filterParameters">Expression parameters.</param>
		/// <param name="currentTableName">Current table name.</param>
		/// <returns><para>One of the codes listed in LLEXPRTARGET.</para></returns>
		public int LlExprTranslateToHostExpression(IntPtr expression, ref object filter, ref object filterParameters, string currentTableName) {
			int targetType = 2;
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlExprTranslateToHostExpression32(this._hJob, expression, ref filter, ref filterParameters, currentTableName, ref targetType));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlExprTranslateToHostExpression64(this._hJob, expression, ref filter, ref filterParameters, currentTableName, ref targetType));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}

			return targetType;
		}
		#endregion

		/// <summary>
		/// <para>Determines the relation of a specified table from the activetable. Does not require a query to the datasource.</para>
		/// </summary>
		/// <param name="pszTable">Specific table.</param>
		/// <returns><para>An identifier determining the relation to the activetable.</para></returns>
		internal TableRelationToActiveTable LlGetTableRelationToActiveTable(string pszTable, bool bOrgName) {
			object result = new object();

			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlGetTableRelationToActiveTable32(this._hJob, pszTable, bOrgName, ref result));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlGetTableRelationToActiveTable64(this._hJob, pszTable, bOrgName, ref result));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}

			if (result is int asInt) {
				if (asInt <= 0)
					return (0 == asInt) ? TableRelationToActiveTable.Current : TableRelationToActiveTable.Above;
				else
					return TableRelationToActiveTable.Below;
			}

			return TableRelationToActiveTable.NotInHierarchy;
		}

		public static void LlUtilsAddResourcefilesStream(string name, Stream stream, bool packed) {
			switch (CurrentProcessType) {
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlUtilsAddResourcefilesStream32(name, new StreamWrapper(stream), packed));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlUtilsAddResourcefilesStream64(name, new StreamWrapper(stream), packed));
					break;
				default:
					throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}
	}
}
