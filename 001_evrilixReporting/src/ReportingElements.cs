using System;
using System.Collections;
using System.Collections.Generic;

namespace evrilix.Reporting
{
	/// <summary>
	/// Abstract base class for element collections.
	/// </summary>
	public abstract class ElementBaseEnumerator : IDictionaryEnumerator
	{
		// Members
		protected ListLabel m_LL;
		protected IDictionaryEnumerator m_Enumerator;

		public abstract Element Current
		{
			get;
		}

		internal ElementBaseEnumerator(ListLabel ll, IDictionary values)
		{
			m_LL = ll;
			m_Enumerator = values.GetEnumerator();
		}

		object IEnumerator.Current
		{
			get { return Current; }
		}

		System.Collections.DictionaryEntry IDictionaryEnumerator.Entry
		{
			get { return m_Enumerator.Entry; }
		}

		object IDictionaryEnumerator.Key
		{
			get { return m_Enumerator.Key; }
		}

		public string Name
		{
			get { return m_Enumerator.Key.ToString(); }
		}

		public object Value
		{
			get { return m_Enumerator.Value; }
		}

		public bool MoveNext()
		{
			return m_Enumerator.MoveNext();
		}

		public void Reset()
		{
			m_Enumerator.Reset();
		}
	}

	/// <summary>
	/// Abstract base class for elements.
	/// </summary>
	public abstract class Element
	{
		// Members
		protected ListLabel m_LL;
		protected string m_Name;
		protected object m_Value;

		public abstract bool IsUsed();

		private Element()
		{
		}

		internal Element(ListLabel ll, string name, object value)
		{
			m_LL = ll;
			m_Name = name;
			m_Value = value;
		}

		public string Name
		{
			get { return m_Name; }
		}

		public object Value
		{
			get { return m_Value; }
		}
	}

	#region Project Parameters

		/// <summary>
		/// Provides access to List and Label project parameters.
		/// Use this class to query predefined project parameters and modify them at printing stage.
		/// </summary>
		/// <remarks>
		/// You can also define your own project parameters in this collection.
		/// To use these parameters in expressions in RTF fields, prefix their names with an underscore character.
		/// Predefined parameters do not require prefixes (except for the standard page paramaters).
		/// </remarks>
		public sealed class ProjectParameters : IEnumerable<ProjectParameter>
		{
			// Members
			private LlCore _parentCore;
			private System.Collections.Generic.List<ProjectParameter> _parameters;
			private ProjectParameters()
			{
			}

			internal ProjectParameters(LlCore parentCore)
			{
				_parameters = new System.Collections.Generic.List<ProjectParameter>();
				_parentCore = parentCore;
			}

			/// <summary>
			/// Clears the user defined project parameters.
			/// </summary>
			public void Clear()
			{
				_parameters.Clear();
				// Reset user defined project parameters
				_parentCore.LlSetDefaultProjectParameter(null, null, LlProjectParameterFlag.Public);
			}

			/// <summary>
			/// Defines a new project parameter with name and empty value.
			/// </summary>
			/// <param name="parameterName">string Name of the project parameter. Use a leading underscore to access the parameter in expressions.</param>
			/// <returns>New list ProjectParameter.</returns>
			public ProjectParameter NewParameter(string parameterName)
			{
				return NewParameter(parameterName, (string)null);
			}

			/// <summary>
			/// Defines a new project parameter with name and value.
			/// </summary>
			/// <param name="parameterName">string Name of the project parameter. Use a leading underscore to access the parameter in expressions.</param>
			/// <param name="parameterValue">string Value of the project parameter.</param>
			/// <returns>New list project parameter object.</returns>
			public ProjectParameter NewParameter(string parameterName, string parameterValue)
			{
				return new ProjectParameter(_parentCore, parameterName, parameterValue);
			}

			/// <summary>
			/// Adds a project parameter to the collection.
			/// </summary>
			/// <param name="parameter">ProjectParameter</param>
			public void Add(ProjectParameter parameter)
			{
				_parameters.Add(parameter);
				LlProjectParameterFlag flags = (LlProjectParameterFlag)(0
					| (int)parameter.Visibility
					| (int)parameter.Scope
					| (int)parameter.ParameterType
					| (parameter.SaveDefaultValue ? (int)LlProjectParameterFlag.SaveDefault : 0));

				_parentCore.LlSetDefaultProjectParameter(parameter.Name, parameter.Value, flags);
			}

			private System.Collections.Generic.List<string> ParameterNames
			{
				get
				{
					// Define driver supplied parameters
					string parameters;

					LlProjectParameterFlag flags = LlProjectParameterFlag.Public;

					if (_parentCore.IsPrinting)
						parameters = _parentCore.LlPrintGetProjectParameter("LL.RETURNALL", false, ref flags);
					else
						parameters = _parentCore.LlGetDefaultProjectParameter("LL.RETURNALL", ref flags);

					var pNames = new System.Collections.Generic.List<string>();

					if (string.IsNullOrEmpty(parameters))
						return pNames;

					string[] names = parameters.Split(new char[] { ';' });

					pNames.AddRange(names);

					return pNames;
				}
			}

			System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
			{
				return GetEnumerator();
			}

			/// <summary>
			/// Returns an enumerator that will iterate through the collection.
			/// </summary>
			/// <returns><see cref="ProjectParameter"/> Iterator</returns>
			public System.Collections.Generic.IEnumerator<ProjectParameter> GetEnumerator()
			{
				var pNames = ParameterNames;
				// Add user defined parameters
				foreach (ProjectParameter parameter in _parameters)
				{
					if (pNames.Contains(parameter.Name) == false)
						pNames.Add(parameter.Name);
				}
				// Generate elements from those names
				foreach (var name in pNames)
				{
					LlProjectParameterFlag flags = LlProjectParameterFlag.Public;

					if (_parentCore.IsPrinting)
						_parentCore.LlPrintGetProjectParameter(name, false, ref flags);
					else
						_parentCore.LlGetDefaultProjectParameter(name, ref flags);

					var param = new ProjectParameter(_parentCore, name, flags);

					yield return param;
				}
			}

			/// <summary>
			/// Returns a project parameter instance for the project parameter with the specified name.
			/// If the parameter is not defined as user defined parameter, a new instance for that name is returned.
			/// </summary>
			/// <param name="parameterName">name of the parameter</param>
			/// <returns>Project parameter with the specified name.</returns>
			public ProjectParameter this[string parameterName]
			{
				get
				{
					foreach (ProjectParameter parameter in _parameters)
					{
						if (parameter.Name == parameterName)
							return parameter;
					}
					return new ProjectParameter(_parentCore, parameterName);
				}

				set
				{
					foreach (ProjectParameter parameter in _parameters)
					{
						if (parameter.Name == parameterName)
						{
							parameter.Value = value.Value;
							return;
						}
					}
					new ProjectParameter(_parentCore, parameterName).Value = value.Value;
				}
			}

			/// <summary>
			/// Returns a project parameter instance for the project parameter with the specified project parameter.
			/// </summary>
			/// <param name="parameter">Project parameter id</param>
			/// <returns>Project parameter with the specified id.</returns>
			public ProjectParameter this[LlProjectParameter parameter]
			{
				get
				{
					return this[ProjectParameterEnum.GetString(parameter)];
				}

				set
				{
					this[ProjectParameterEnum.GetString(parameter)] = value;
				}
			}

			//--------------------------------------------------------
			/// <summary>
			/// Helper class to ease the handling of predefined project paramter flags
			/// </summary>
			internal static class ProjectParameterEnum
			{
				internal static string GetString(LlProjectParameter parameter)
				{
					switch(parameter)
					{
					case (LlProjectParameter.FaxQueue):
						return "LL.FAX.Queue";

					case (LlProjectParameter.FaxRecipNumber):
						return "LL.FAX.RecipNumber";

					case (LlProjectParameter.FaxRecipName):
						return "LL.FAX.RecipName";

					case (LlProjectParameter.FaxSenderName):
						return "LL.FAX.SenderName";

					case (LlProjectParameter.FaxSenderCompany):
						return "LL.FAX.SenderCompany";

					case (LlProjectParameter.FaxSenderDepartment):
						return "LL.FAX.SenderDepartment";

					case (LlProjectParameter.FaxSenderBillingCode):
						return "LL.FAX.SenderBillingCode";

					case (LlProjectParameter.MailTo):
						return "LL.MAIL.To";

					case (LlProjectParameter.MailCC):
						return "LL.MAIL.CC";

					case (LlProjectParameter.MailBCC):
						return "LL.MAIL.BCC";

					case (LlProjectParameter.MailFrom):
						return "LL.MAIL.From";

					case (LlProjectParameter.MailReplyTo):
						return "LL.MAIL.ReplyTo";

					case (LlProjectParameter.MailSubject):
						return "LL.MAIL.Subject";

					case (LlProjectParameter.MinPageCount):
						return "LL.MinPageCount";

					case (LlProjectParameter.ProjectDescription):
						return "LL.ProjectDescription";

					case (LlProjectParameter.SlideShowXformID):
						return "LL.SlideShow.TransformationID";

					case (LlProjectParameter.ActiveLayout):
						return "LL.ActiveLayout";

					case (LlProjectParameter.IssueCount):
						return "LL.IssueCount";

					case (LlProjectParameter.SingleFileDrilldown):
						return "LL.EmbedDrilldownReports";

					case (LlProjectParameter.PageCondition):
						return "LL.PageCondition";

					case (LlProjectParameter.PrintJobLanguage):
						return "LL.PrintJobLCID";

					case (LlProjectParameter.SortOrderID):
						return "LL.SortOrderID";

					case (LlProjectParameter.SaveAsFormat):
						return "SaveAs.Format";

					case (LlProjectParameter.SaveAsFilename):
						return "SaveAs.Filename";

					case (LlProjectParameter.SaveAsShowDialog):
						return "SaveAs.ShowDialog";

					case (LlProjectParameter.SaveAsNoSaveQuery):
						return "SaveAs.NoSaveQuery";

					case (LlProjectParameter.SaveAsShowResult):
						return "SaveAs.ExecApp";

					case (LlProjectParameter.MultiPassCondition):
						return "LL.MultiPassCondition";

					case (LlProjectParameter.MultiPassCount):
						return "LL.MultiPassCount";

					case (LlProjectParameter.LabelCopyCount):
						return "LL.LabelCopyCount";

					case (LlProjectParameter.PageWrapCondition):
						return "LL.PageWrapCondition";

					default:
						return string.Empty;
					}
				}
			}
		}

		/// <summary>
		/// Describes a List and Label project parameter
		/// </summary>
		public sealed class ProjectParameter
		{
			// Members
			private LlCore _parentCore;
			private ProjectParameter()
			{
			}

			internal ProjectParameter(LlCore parentCore, string parameterName)
				: this(parentCore, parameterName, null)
			{
			}

			internal ProjectParameter(LlCore parentCore, string parameterName, LlProjectParameterFlag flags)
				: this(parentCore, parameterName, null)
			{
				this.Flags = flags;
			}

			internal ProjectParameter(LlCore parentCore, string parameterName, string parameterValue)
			{
				_parentCore = parentCore;
				Visibility = LlProjectParameterVisibility.Public;
				Scope = LlProjectParameterScope.Global;

				// Use appropriate defaults for different pre-defined parameters
				switch (parameterName)
				{
					case ("SaveAs.Format"):
					case ("SaveAs.Filename"):
					case ("SaveAs.ShowDialog"):
					case ("SaveAs.NoSaveQuery"):
					case ("LL.ActiveLayout"):
					case ("LL.ProjectDescription"):
						ParameterType = LlProjectParameterType.Value;
						SaveDefaultValue = false; // Predefined
						break;

					case ("LL.SortOrderID"):
						ParameterType = LlProjectParameterType.Value;
						SaveDefaultValue = true; // Predefined
						break;

					default:
						ParameterType = LlProjectParameterType.Formula;
						SaveDefaultValue = false;
						break;
				}

				Category = LlProjectParameterCategory.User;

				this.Name = parameterName;

				if (parameterValue != null)
					this.Value = parameterValue;
			}

			/// <summary>
			/// Gets or sets the name of the project parameter.
			/// </summary>
			/// <value>The name of the parameter. Use a leading underscore to access the parameter in expressions.</value>
			public string Name
			{
				get;
				set;
			}

			/// <summary>
			/// Gets or sets the project parameter visibility.
			/// </summary>
			public LlProjectParameterVisibility Visibility
			{
				get;
				set;
			}

			/// <summary>
			/// Gets or sets the project parameter scope
			/// </summary>
			public LlProjectParameterScope Scope
			{
				get;
				set;
			}

			/// <summary>
			/// Gets or sets the project parameter type
			/// </summary>
			public LlProjectParameterType ParameterType
			{
				get;
				set;
			}

			/// <summary>
			/// Gets or sets that the parameter value will be saved along with other project data or read from project file and not initialized at load time.
			///	Should be set true, if you want to modify the parameter at runtime.
			/// </summary>
			public bool SaveDefaultValue
			{
				get;
				set;
			}

			/// <summary>
			/// Gets or sets the project parameter category.
			/// </summary>
			public LlProjectParameterCategory Category
			{
				get;
				set;
			}

			/// <summary>
			/// Gets or sets the value of the project parameter.
			/// </summary>
			public string Value
			{
				get
				{
					string value;
					LlProjectParameterFlag flags = LlProjectParameterFlag.Public;

					if (_parentCore.IsPrinting)
						value = _parentCore.LlPrintGetProjectParameter(Name, false, ref flags);
					else
						value = _parentCore.LlGetDefaultProjectParameter(Name, ref flags);

					Flags = flags;

					return value;
				}

				set
				{
					if (_parentCore.IsPrinting)
						_parentCore.LlPrintSetProjectParameter(Name, value, Flags); // set for current print job
					else
						_parentCore.LlSetDefaultProjectParameter(Name, value, Flags); // set as default
				}
			}

			/// <summary>
			/// Gets or sets the project parameter flags.
			/// </summary>
			private LlProjectParameterFlag Flags
			{
				// Combines all parameter attributes into a flags value
				get
				{
					return (LlProjectParameterFlag)(0
						| (int)Visibility
						| (int)Scope
						| (int)ParameterType
						| (SaveDefaultValue ? (int)LlProjectParameterFlag.SaveDefault : 0));
				}

				// Extract and separate parameter attibutes from a flags value
				set
				{
					Category = (LlProjectParameterCategory)((int)value & 0xf);
					Visibility = (LlProjectParameterVisibility)((int) value & 0x40000000);
					Scope = (LlProjectParameterScope)((int) value & 0x10000000);
					ParameterType = (LlProjectParameterType)((int) value & 0x20000000);
					SaveDefaultValue = (value & LlProjectParameterFlag.SaveDefault) != 0;
				}
			}

			/// <summary>
			/// Returns the evaluated project parameter. Project parameters are evaluated whenever they are read.
			/// </summary>
			public string EvaluatedValue
			{
				get
				{
					if (_parentCore.IsPrinting)
					{
						// use LlPrintGetProjectParameter because it supports printer simulation
						LlProjectParameterFlag flags = LlProjectParameterFlag.Public;
						var value = _parentCore.LlPrintGetProjectParameter(Name, true, ref flags);
						Flags = flags;  // Extract additional details

						return value;
					}

					throw new InvalidOperationException("Evaluated project parameters can only be queried while printing.");
				}
			}

			/// <summary>
			/// Reads the project parameter value from a specific project file.
			/// </summary>
			/// <param name="projectFile">The project file from which the value should be read.</param>
			/// <returns>The value of the requested project parameter of the project file.</returns>
			public string ValueFromProjectFile(string projectFile)
			{
				return _parentCore.LlGetProjectParameter(projectFile, Name);
			}
		}

	#endregion
}
