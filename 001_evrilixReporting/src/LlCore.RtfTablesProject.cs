using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using evrilix.Reporting.Dom;
using evrilix.Reporting.DataProviders;
using System.Collections.ObjectModel;
using DataProvider = evrilix.Reporting.DataProviders.ISupportsParameters;

namespace evrilix.Reporting
{
    public sealed partial class LlCore : IDisposable
    {
        #region Public Variables
        #region Platform wrapper

        #region RTF object handling

        /**
		*@brief Creates a new RTF object
		*
		*@returns The object instance
		*@retval IntPtr Object instance
		*
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_RUNTIME Unknown error
		*
		*Create a new RTF object and initializes it. Use the returned pointer
		*to access the object's methods with LlRTFXXX API calls. After using the object, you need to destroy
		*it with LlRTFDeleteObject.
		**/
        public IntPtr LlRTFCreateObject()
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    return NativeMethods.LlRTFCreateObject32(this._hJob);

                case LlCore.ProcessType.pt64Bit:
                    return NativeMethods.LlRTFCreateObject64(this._hJob);

                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }


        /**
		*@internal @brief Registers an event sink for an RTF object
		*
		*@param objectInstance The object instance created with LlRTFCreateObject
		*@param notifyInterface Pointer to a class derived from IRTFEditorEventSink
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_RTF_INVALIDOBJECTHANDLE Invalid RTF object instance
		*@retval E_RUNTIME Unknown error
		**/
        internal void LlRTFEditorSetEventSink(IntPtr objectInstance, IntPtr notifyInterface)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlRTFEditorSetEventSink32(this._hJob, objectInstance, notifyInterface));
                    break;

                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlRTFEditorSetEventSink64(this._hJob, objectInstance, notifyInterface));
                    break;

                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }


        /**
		*@internal @brief Performs an inplace designer interaction
		*
		*@param nAction Designer action to perform: InplaceDesignerAction.doCopy, InplaceDesignerAction.doCut, InplaceDesignerAction.doDelete, InplaceDesignerAction.doUndo, InplaceDesignerAction.doRedo, InplaceDesignerAction.doBold, InplaceDesignerAction.doItalic, InplaceDesignerAction.doUnderline
		*
		*@returns bHandled true if event was handled or false if event passed on to system
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_RTF_INVALIDOBJECTHANDLE Invalid RTF object handle or  RTF object handle has not set yet
		*@retval E_RUNTIME Unknown error
		**/
        internal bool LlInplaceDesignerInteraction(InplaceDesignerAction nAction)
        {
            bool bHandled = false;
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlInplaceDesignerInteraction32(this._hJob, System.Convert.ToInt32(nAction), System.IntPtr.Zero, ref bHandled));
                    break;

                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlInplaceDesignerInteraction64(this._hJob, System.Convert.ToInt32(nAction), System.IntPtr.Zero, ref bHandled));
                    break;

                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
            return bHandled;
        }


        /**
		*@brief Deletes the specified RTF object
		*
		*@param objectInstance RTF object instance
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_RTF_INVALIDOBJECTINSTANCE Invalid RTF object instance
		*@retval E_RUNTIME Unknown error
		*
		*This function deletes an object that has been created with LlRTFCreateObject and deallocates all used resources
		**/
        public void LlRTFDeleteObject(IntPtr objectInstance)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlRTFDeleteObject32(this._hJob, objectInstance));
                    break;

                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlRTFDeleteObject64(this._hJob, objectInstance));
                    break;

                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }

            if (this.m_Parent != null) {
                this.m_Parent.RemoveLLXBase(true);
            }
        }


        /**
		*@brief Sets the text of the RTF object
		*
		*@param objectInstance RTF object instance
		*@param text RTF text, stream or path to text file
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_RTF_INVALIDOBJECTINSTANCE Invalid RTF object instance
		*@retval E_RTF_INSTREAMERROR
		*@retval E_RTF_INVALIDFILE
		*@retval E_RUNTIME Unknown error
		*
		**/
        public void LlRTFSetText(IntPtr objectInstance, string text)
        {
            LlRTFSetText(objectInstance, text, 0);
        }

        /**
		*@internal @brief Sets the text of the RTF object
		*
		*@param objectInstance RTF object instance
		*@param text RTF text, stream or path to text file
		*@param flags Additional flags, currently not used
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_RTF_INVALIDOBJECTINSTANCE Invalid RTF object instance
		*@retval E_RTF_INSTREAMERROR
		*@retval E_RTF_INVALIDFILE
		*@retval E_RUNTIME Unknown error
		*
		**/
        internal void LlRTFSetText(IntPtr objectInstance, string text, int flags)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlRTFSetTextEx32(this._hJob, objectInstance, flags, text));
                    break;

                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlRTFSetTextEx64(this._hJob, objectInstance, flags, text));
                    break;

                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }


        /**
		*@brief Gets the text of the RTF object
		*
		*@param objectInstance RTF object instance
		*@param textMode Controls the RTF format detail
		*@param contentMode Return all text or only selected text
		*
		*@returns RTF object text or an error code
		*@returns Text String
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_RTF_INVALIDOBJECTINSTANCE Invalid RTF object instance
		*@retval E_RUNTIME Unknown error
		*
		*Returns the text contents of an RTF object handled by the Rich Text Editor/Display
		**/
        public string LlRTFGetText(IntPtr objectInstance, LlRTFTextMode textMode, LlRTFContentMode contentMode)
        {
            int flags = 0;
            if (textMode == LlRTFTextMode.Plain)
            {
                flags = 1;
            }
            if (contentMode == LlRTFContentMode.AllText)
            {
                flags |= 2;
            }

            return LlRTFGetText(objectInstance, flags);
        }


        /**
		*@internal @brief Gets the text of the RTF object
		*
		*@param objectInstance RTF object instance
		*@param flags Return options, flags can be a combination of: LlRTFGetTextFlags.Plain, LlRTFGetTextFlags.All
		*
		*@returns RTF object text or an error code
		*@returns Text String
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_RTF_INVALIDOBJECTINSTANCE Invalid RTF object instance
		*@retval E_RUNTIME Unknown error
		*
		*Returns the text contents of an RTF object handled by the Rich Text Editor/Display
		**/
        public string LlRTFGetText(IntPtr objectInstance, int flags)
        {
            System.Text.StringBuilder text = null;

            LlCore.ProcessType ptCurrent = LlCore.CurrentProcessType;

            switch (ptCurrent)
            {
                case LlCore.ProcessType.pt32Bit:
                    {
                        text = new System.Text.StringBuilder(NativeMethods.LlRTFGetTextLength32(this._hJob, objectInstance, flags) + 1);
                        LLException.CheckReturn(NativeMethods.LlRTFGetText32(this._hJob, objectInstance, flags, text, text.Capacity));
                        break;
                    }

                case LlCore.ProcessType.pt64Bit:
                    {
                        text = new System.Text.StringBuilder(NativeMethods.LlRTFGetTextLength64(this._hJob, objectInstance, flags) + 1);
                        LLException.CheckReturn(NativeMethods.LlRTFGetText64(this._hJob, objectInstance, flags, text, text.Capacity));
                        break;
                    }

                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }

            return text.ToString();
        }


        /**
		*@brief Opens an editor for an RTF object
		*
		*@param objectInstance RTF object instance
		*@param windowHandle Parent window handle
		*@param hDC Device context
		*@param projectType Defines RTF designer
		*@param modal Controls window modality
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_RTF_INVALIDOBJECTINSTANCE Invalid RTF object instance
		*@retval E_RUNTIME Unknown error
		*
		*Shows an modeless or modal RTF editor. You need to pass the RTF object
		*type using the projectType parameter and other RTF editor options. The following
		*table shows which LlProject is related to which RTF object operation.
		*If the RTF editor is modeless you should close it if the printer
		*connection  printer is closed (LlPrintSetCurrentProject/Clone or LlJobClose) while the
		*RTF editor is still open.
		**/
        public int LlRTFEditObject(IntPtr objectInstance, IntPtr windowHandle, IntPtr hDC, LlProject projectType, bool modal)
        {
            this.InitDataSourceEtc();
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    return NativeMethods.LlRTFEditObject32(this._hJob, objectInstance, windowHandle, hDC, System.Convert.ToInt32(projectType), modal);

                case LlCore.ProcessType.pt64Bit:
                    return NativeMethods.LlRTFEditObject64(this._hJob, objectInstance, windowHandle, hDC, System.Convert.ToInt32(projectType), modal);

                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }


        /**
		*@brief Copies the text of an RTF object to the clipboard
		*
		*@param objectInstance RTF object instance
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_RTF_INVALIDOBJECTINSTANCE Invalid RTF object instance
		*@retval E_INCOMPATIBLEVERSION DLI DLL older than version 14.2, this command is not available
		*@retval E_RUNTIME Unknown error
		*
		*Copies the current RTF object content to the clipboard
		**/
        public void LlRTFCopyToClipboard(IntPtr objectInstance)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlRTFCopyToClipboard32(this._hJob, objectInstance));
                    break;

                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlRTFCopyToClipboard64(this._hJob, objectInstance));
                    break;

                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }


        /**
		*@brief Renders the RTF object
		*
		*@param objectInstance RTF object instance
		*@param hDC Device context handle
		*@param rect Bounding rectangle
		*@param restart Defines if the rendering should start from the beginning or continue with a previously defined state
		*@param state It's usefull when need to do a second render. Pass the pointer to that function parameter here be able to resume on your second render at the point where the first render ended. Use VB.NET's VarPtr or VB.NET's StrPtr to get the  pointer
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_RTF_INVALIDOBJECTINSTANCE Invalid RTF object instance
		*@retval E_INVFILEFORMAT Invalid File format, not a EMF file
		*@retval E_RUNTIME Unknown error
		*
		*Must be called with LlPrintFieldsCallback to print RTF for LlPrint* functions
		*
		*@see LlPrintFieldsCallback
		**/
        public void LlRTFDisplay(IntPtr objectInstance, IntPtr hDC, RECT rect, bool restart, IntPtr state)
        {
            IntPtr p = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(RECT)));
            Marshal.StructureToPtr(rect, p, false);

            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlRTFDisplay32(this._hJob, objectInstance, hDC, p.ToInt32(), restart, state));
                    break;

                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlRTFDisplay64(this._hJob, objectInstance, hDC, p, restart, state));
                    break;

                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
            Marshal.FreeHGlobal(p);
        }


        /**
		*@brief Disable RTF designer action
		*
		*@param objectInstance RTF object instance
		*@param controlID As documented for the Rich Text Editor UI
		*
		*This function can be used to remove certain elements from the RTF ribbon tabs and the toolbar.
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_RTF_INVALIDOBJECTINSTANCE Invalid RTF object instance
		*@retval E_RUNTIME Unknown error
		**/

        public void LlRTFEditorProhibitAction(IntPtr objectInstance, int controlID)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlRTFEditorProhibitAction32(this._hJob, objectInstance, controlID));
                    break;

                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlRTFEditorProhibitAction64(this._hJob, objectInstance, controlID));
                    break;

                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /**
		*@brief Invokes RTF designer command
		*
		*@param objectInstance RTF object instance
		*@param controlID As documented for the Rich Text Editor UI
		*
		*This function can be used to execute a designer command, such as "insert column break"
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_RTF_INVALIDOBJECTINSTANCE Invalid RTF object instance
		*@retval E_RUNTIME Unknown error
		**/
        public int LlRTFEditorInvokeAction(IntPtr objectInstance, int controlID)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    return NativeMethods.LlRTFEditorInvokeAction32(this._hJob, objectInstance, controlID);
                case LlCore.ProcessType.pt64Bit:
                    return NativeMethods.LlRTFEditorInvokeAction64(this._hJob, objectInstance, controlID);
                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /**
		*@brief Disable RTF designer action
		*
		*@param objectInstance RTF object instance
		*@param action As documented for the Rich Text Editor UI: LlRTFEditorAction.cmdFont, LlRTFEditorAction.cmdParagraph
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_RTF_INVALIDOBJECTINSTANCE Invalid RTF object instance
		*@retval E_RUNTIME Unknown error
		*@retval E_RTF_COMMANDINUSE
		*
		*@see LlRTFEditorProhibitAction
		*
		*Can be used to remove certain ribbon tabs
		**/
        public void LlRTFEditorProhibitAction(IntPtr objectInstance, LlRTFEditorAction action)
        {
            LlRTFEditorProhibitAction(objectInstance, Convert.ToInt32(action));
        }

        /**
		*@internal @brief Gets the handle of the window of the RTF control that displays the formatted text.
		*
		*@param objectInstance RTF object instance
		*
		*@returns Window handle or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_RTF_INVALIDOBJECTINSTANCE Invalid RTF object instance
		*@retval E_RUNTIME Unknown error
		*
		*Returns the window handle of the RTF control that displays the formatted
		*text of an RTF object handled by the Rich Text Editor/Display.
		**/
        internal IntPtr LlRTFEditorGetRTFControlHandle(IntPtr objectInstance)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    return new IntPtr(NativeMethods.LlRTFEditorGetRTFControlHandle32(this._hJob, objectInstance));

                case LlCore.ProcessType.pt64Bit:
                    return new IntPtr(NativeMethods.LlRTFEditorGetRTFControlHandle64(this._hJob, objectInstance));

                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }


        /**
		*@brief Returns table remaining space
		*
		*@param fieldName Name of table field
		*@param dimension Dimension used
		*
		*@returns Remaining space in % or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_RUNTIME Unknown error
		*
		*@nolabel
		*
		*@note Use it in a  callback function as a part of a printing process,
		*this function is do delete overlapped RTF tables
		*/
        public int LlPrintGetRemainingSpacePerTable(string fieldName, int dimension)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    return NativeMethods.LlPrintGetRemainingSpacePerTable32(this._hJob, fieldName, dimension);
                case LlCore.ProcessType.pt64Bit:
                    return NativeMethods.LlPrintGetRemainingSpacePerTable64(this._hJob, fieldName, dimension);
                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }
        #endregion RTF object handling

        #region Parameters
        /**
		*@internal @brief Sets the default value of a parameter
		*
		*@param parameter Parameter name
		*@param value Value
		*@param flags Combination of LL_PROJECT_PARAMETER_VALUE_DYNAMIC, LL_PROJECT_PARAMETER_VALUE_EDITABLE  and LL_PROJECT_PARAMETER_VALUE_HIDDEN
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_PARAMETER_UNKNOWN Unknown parameter name
		*@retval E_PARAMETER_VALUE_MISSING No value defined with LL_PROJECT_PARAMETER_VALUE_DYNAMIC flags
		*@retval E_INVOBJECTNAME Invalid object name
		*
		*@nolabel
		*
		*@note Listing groups have a Suppress parameter as well.
		*@note It's need to call those functions before call designer LlDefineLayout.
		**/
        internal void LlSetDefaultProjectParameter(string parameter, string value, LlProjectParameterFlag flags)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlSetDefaultProjectParameter32(this._hJob, parameter, value, System.Convert.ToInt32(flags)));
                    break;

                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlSetDefaultProjectParameter64(this._hJob, parameter, value, System.Convert.ToInt32(flags)));
                    break;

                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }


        /**
		*@internal @brief Gets the default value of a parameter
		*
		*@param parameter Parameter name
		*@param ByRef flags Combination of LL_PROJECT_PARAMETER_VALUE_DYNAMIC, LL_PROJECT_PARAMETER_VALUE_EDITABLE  and LL_PROJECT_PARAMETER_VALUE_HIDDEN
		*
		*@returns0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_PARAMETER_UNKNOWN Unknown parameter name
		*@retval E_INVOBJECTNAME Invalid object name
		*
		*@nolabel
		*
		*@note It's need to call those functions before call designer LlDefineLayout.
		**/
        internal string LlGetDefaultProjectParameter(string parameter, ref LlProjectParameterFlag flags)
        {
            System.Text.StringBuilder buffer = new System.Text.StringBuilder(DefaultBufferSize);

            int _flags = Convert.ToInt32(flags);
            LlCore.ProcessType ptCurrent = LlCore.CurrentProcessType;
            switch (ptCurrent)
            {
                case LlCore.ProcessType.pt32Bit:
                    {
                        int nResult = NativeMethods.LlGetDefaultProjectParameter32(this._hJob, parameter, buffer, buffer.Capacity, ref _flags);
                        if ((nResult == -44))
                        {
                            buffer = new System.Text.StringBuilder(NativeMethods.LlGetDefaultProjectParameter32(this._hJob, parameter, null, 0, ref _flags));
                            LLException.CheckReturn(NativeMethods.LlGetDefaultProjectParameter32(this._hJob, parameter, buffer, buffer.Capacity, ref _flags));
                        }
                        else
                        {
                            LLException.CheckReturn(nResult);
                        }
                        break;
                    }

                case LlCore.ProcessType.pt64Bit:
                    {
                        int nResult = NativeMethods.LlGetDefaultProjectParameter64(this._hJob, parameter, buffer, buffer.Capacity, ref _flags);
                        if ((nResult == -44))
                        {
                            buffer = new System.Text.StringBuilder(NativeMethods.LlGetDefaultProjectParameter64(this._hJob, parameter, null, 0, ref _flags));
                            LLException.CheckReturn(NativeMethods.LlGetDefaultProjectParameter64(this._hJob, parameter, buffer, buffer.Capacity, ref _flags));
                        }
                        else
                        {
                            LLException.CheckReturn(nResult);
                        }
                        break;
                    }

                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
            flags = (LlProjectParameterFlag)_flags;

            return buffer.ToString();
        }


        /**
		*@internal @brief Sets the value of a parameter
		*
		*@param parameter Parameter name
		*@param value Value
		*@param flags Combination of LL_PROJECT_PARAMETER_VALUE_DYNAMIC, LL_PROJECT_PARAMETER_VALUE_EDITABLE  and LL_PROJECT_PARAMETER_VALUE_HIDDEN
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_PARAMETER_UNKNOWN Unknown parameter name
		*@retval E_PARAMETER_VALUE_MISSING No value defined with LL_PROJECT_PARAMETER_VALUE_DYNAMIC flag
		*
		*@nolabel
		*
		*@note Listing groups have a Suppress parameter as well.
		**/
        internal void LlPrintSetProjectParameter(string parameter, string value, LlProjectParameterFlag flags)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintSetProjectParameter32(this._hJob, parameter, value, System.Convert.ToInt32(flags)));
                    break;

                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintSetProjectParameter64(this._hJob, parameter, value, System.Convert.ToInt32(flags)));
                    break;

                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }


        /**
		*@internal @brief Gets the value of a parameter
		*
		*@param parameter Parameter name
		*@param evaluated Returns value or dynamic data field formula
		*@param flags Combination of LL_PROJECT_PARAMETER_VALUE_DYNAMIC, LL_PROJECT_PARAMETER_VALUE_EDITABLE  and LL_PROJECT_PARAMETER_VALUE_HIDDEN
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_PARAMETER_UNKNOWN Unknown parameter name
		*
		*@nolabel
		*
		*@note Listing groups have a Suppress parameter as well.
		**/
        internal string LlPrintGetProjectParameter(string parameter, bool evaluated, ref LlProjectParameterFlag flags)
        {
            System.Text.StringBuilder buffer = new System.Text.StringBuilder(DefaultBufferSize);

            int _flags = Convert.ToInt32(flags);
            LlCore.ProcessType ptCurrent = LlCore.CurrentProcessType;
            switch (ptCurrent)
            {
                case LlCore.ProcessType.pt32Bit:
                    {
                        int nResult = NativeMethods.LlPrintGetProjectParameter32(this._hJob, parameter, evaluated ? 1 : 0, buffer, buffer.Capacity, ref _flags);
                        if ((nResult == -44))
                        {
                            buffer = new System.Text.StringBuilder(NativeMethods.LlPrintGetProjectParameter32(this._hJob, parameter, evaluated ? 1 : 0, null, 0, ref _flags));
                            LLException.CheckReturn(NativeMethods.LlPrintGetProjectParameter32(this._hJob, parameter, evaluated ? 1 : 0, buffer, buffer.Capacity, ref _flags));
                        }
                        else
                        {
                            LLException.CheckReturn(nResult);
                        }
                        break;
                    }

                case LlCore.ProcessType.pt64Bit:
                    {
                        int nResult = NativeMethods.LlPrintGetProjectParameter64(this._hJob, parameter, evaluated ? 1 : 0, buffer, buffer.Capacity, ref _flags);
                        if ((nResult == -44))
                        {
                            buffer = new System.Text.StringBuilder(NativeMethods.LlPrintGetProjectParameter64(this._hJob, parameter, evaluated ? 1 : 0, null, 0, ref _flags));
                            LLException.CheckReturn(NativeMethods.LlPrintGetProjectParameter64(this._hJob, parameter, evaluated ? 1 : 0, buffer, buffer.Capacity, ref _flags));
                        }
                        else
                        {
                            LLException.CheckReturn(nResult);
                        }
                        break;
                    }

                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
            flags = (LlProjectParameterFlag)_flags;

            return buffer.ToString();
        }


        #endregion

        #region Database functions

        #region Database tables

        /**
		*@brief Defines a table
		*
		*@param tableName Name of the table
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_VAR_DUPLICATE_INVALID Duplicate table name
		*@retval E_VAR_OVERFLOW Variable overflow
		*
		*If the DLI detects that a table is missing field names, LL will enter a special mode. In this mode LL remembers the parameters passed to LlDbAddTable. When you switch to the first data record, LL will try to fetch the fieldnames for the table and then automagically call LlDbAddTable for this table with all needed parameters. No extra coding needed.
		``` 
		LL_x = LlProjectOpen(LL_PROJECT_LIST, "list1.lst", 0);

		LlDbAddTable("Kunde", LL_OPTION_AUTOMATICFIELDS);
		(...)

		LlPreview(LL_PREVIEW_DISPLAY_MODAL);
		``` 
		**/
        public void LlDbAddTable(string tableName)
        {
            LlDbAddTable(tableName, LlTableOptions.None);
        }


        /**
		*@brief Defines a table
		*
		*@param tableName Name of the table
		*@param options Options like LL_TABLE_AUTOMATICFIELDS to add it if you are going to define your data by row later.
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_VAR_DUPLICATE_INVALID Duplicate table name
		*@retval E_VAR_OVERFLOW Variable overflow
		*
		*
		*If the DLI detects that a table is missing field names, LL will enter a special mode. In this mode LL remembers the parameters passed to LlDbAddTable. When you switch to the first data record, LL will try to fetch the fieldnames for the table and then automagically call LlDbAddTable for this table with all needed parameters. No extra coding needed.
		``` 
		LL_x = LlProjectOpen(LL_PROJECT_LIST, "list1.lst", 0);

		LlDbAddTable("Kunde", LL_OPTION_AUTOMATICFIELDS);
		(...)

		LlPreview(LL_PREVIEW_DISPLAY_MODAL);
		``` 
		**/
        public void LlDbAddTable(string tableName, LlTableOptions options)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlDbAddTableEx32(this._hJob, tableName, string.Empty, Convert.ToInt32(options)));
                    break;
                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlDbAddTableEx64(this._hJob, tableName, string.Empty, Convert.ToInt32(options)));
                    break;
                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }


        /**
		*@brief Sets the master table, this function is obsolete!
		*
		*@param tableName Name of the table
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_VAR_UNKNOWN Unknown table name
		*
		*The first table name used as parameter to LlDbAddTable is used as master table by default.
		**/
        public void LlDbSetMasterTable(string tableName)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlDbSetMasterTable32(this._hJob, tableName));
                    break;
                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlDbSetMasterTable64(this._hJob, tableName));
                    break;
                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /* deprecated since 17.0
		 <summary>
		 Defines a table relation, used in list projects only, this functions is obsolete.
		 
		*@param tableName Name of the table
		*@param parentTableName Name of the parent table
		*@param relationName Name of the relation, needed with some database types like the generic, the batrieve or different mdb drivers
		*@param keyFieldName Name of the key field in the table
		*@param parentKeyFieldName Name of the key field in the parent table
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_VAR_OVERFLOW Variable overflow
		*
		*Defines the relation between tables. When using a RDO/ADO recordset you can define a relation by letting LL fetch the column names from a field. For DAO you can let LL fetch the relation definitions, but if you pass a keyfield you will get the DAO recordset by the name passed.
		 
		 The name of the field should *not* include the table name. Specifying key and parent key field names can be helpful when using dynamic parameter binding.
		 
         </summary>
		*/
        public void LlDbAddTableRelation(string tableName, string parentTableName, string relationName, string keyFieldName, string parentKeyFieldName)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlDbAddTableRelationEx32(this._hJob, tableName, parentTableName, relationName, string.Empty, keyFieldName, parentKeyFieldName));
                    break;
                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlDbAddTableRelationEx64(this._hJob, tableName, parentTableName, relationName, string.Empty, keyFieldName, parentKeyFieldName));
                    break;
                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }


        /**
		 <summary>
		 Defines a table relation, used in list projects only, this functions is obsolete.
		 
		*@param tableName Name of the table
		*@param parentTableName Name of the parent table
		*@param relationName Name of the relation, needed with some database types like the generic, the batrieve or different mdb drivers
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_VAR_OVERFLOW Variable overflow
		*
		 Defines the relation between tables. When using a RDO/ADO recordset you can define a relation by letting LL fetch the column names from a field. For DAO you can let LL fetch the relation definitions, but if you pass a keyfield you will get the DAO recordset by the name passed.
		 </summary>
		*/
        public void LlDbAddTableRelation(string tableName, string parentTableName, string relationName)
        {
            LlDbAddTableRelation(tableName, parentTableName, relationName, string.Empty, string.Empty);
        }


        #endregion Database tables

        #region Sort orders

        /**
		*@internal @brief Define sort order for a table (obsolete!)
		*
		*@param tableName Name of the table
		*@param sortOrderName Arbitrary name of the sort order
		*@param fieldNames Semicolon (';') separated list of column/field names For descending order append a ! to the field name, like "F1; F2; F3!"
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_VAR_UNKNOWN Unknown table name
		*@retval E_VAR_OVERFLOW Variable overflow
		*@retval E_INVARGUMENT Invalid argument
		*
		*
		*@note This method should not be used any longer, use the DLI's autodefine sort order functionality instead.
		**/
        internal void LlDbAddTableSortOrder(string tableName, string sortOrderName, string fieldNames)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlDbAddTableSortOrderEx32(this._hJob, tableName, sortOrderName, string.Empty, fieldNames));
                    break;
                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlDbAddTableSortOrderEx64(this._hJob, tableName, sortOrderName, string.Empty, fieldNames));
                    break;
                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /**
		*@internal @brief Define sort order for a table (obsolete!)
		*
		*@param tableName Name of the table
		*@param sortOrderName Arbitrary name of the sort order
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_VAR_UNKNOWN Unknown table name
		*@retval E_VAR_OVERFLOW Variable overflow
		*@retval E_INVARGUMENT Invalid argument
		*
		*
		*@note This method should not be used any longer, use the DLI's autodefine sort order functionality instead.
		**/
        public void LlDbAddTableSortOrder(string tableName, string sortOrderName)
        {
            LlDbAddTableSortOrder(tableName, sortOrderName, string.Empty);
        }


        #endregion

        #region LlPrint Database Events

        /**
		 <summary>
		 Returns the current table name
		 
		*@param CompletePath Whether subtables of nested tables (list projects only) are included.
		*
		*@returns Table name or an error code
		*@returns String Table name
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*
		*
		 This function can be used in the *LlPrint events* (- Callback in VB.NET) such as LlPrintDbOpenTable (- Callback in VB.NET) to find out the name of the current table.
		 
		 List projects can contain nested tables. Referencing **LlPrintDbGetCurrentTable(0)** within a subtable event results in the subtable's name. **LlPrintDbGetCurrentTable(1)** includes the full path.
         </summary>
		*/
        public string LlPrintDbGetCurrentTable(bool CompletePath)
        {
            System.Text.StringBuilder buffer = new System.Text.StringBuilder(256);

            LlCore.ProcessType ptCurrent = LlCore.CurrentProcessType;
            switch (ptCurrent)
            {
                case LlCore.ProcessType.pt32Bit:
                    {
                        int nResult = NativeMethods.LlPrintDbGetCurrentTable32(this._hJob, buffer, buffer.Capacity, CompletePath);
                        if ((nResult == -44))
                        {
                            buffer = new System.Text.StringBuilder(NativeMethods.LlPrintDbGetCurrentTable32(this._hJob, null, 0, CompletePath));
                            LLException.CheckReturn(NativeMethods.LlPrintDbGetCurrentTable32(this._hJob, buffer, buffer.Capacity, CompletePath));
                        }
                        else
                        {
                            LLException.CheckReturn(nResult);
                        }
                        break;
                    }

                case LlCore.ProcessType.pt64Bit:
                    {
                        int nResult = NativeMethods.LlPrintDbGetCurrentTable64(this._hJob, buffer, buffer.Capacity, CompletePath);
                        if ((nResult == -44))
                        {
                            buffer = new System.Text.StringBuilder(NativeMethods.LlPrintDbGetCurrentTable64(this._hJob, null, 0, CompletePath));
                            LLException.CheckReturn(NativeMethods.LlPrintDbGetCurrentTable64(this._hJob, buffer, buffer.Capacity, CompletePath));
                        }
                        else
                        {
                            LLException.CheckReturn(nResult);
                        }
                        break;
                    }

                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }

            return buffer.ToString();
        }

        /**
		 <summary>
		 Gets current table filter
		 
		*@param filterIred filter variable
		*@param parameters Parameter values of the filter
		*
		*@returns 0 or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*
		*
		 This function can be used in the *LlPrint events* (- Callback in VB.NET) such as LlPrintDbOpenTable (- Callback in VB.NET) to get the filter for the current table. If no filter is defined both variables will be of type vbNull.
         </summary>
		*/
        public void LlPrintDbGetCurrentTableFilter(ref object filter, ref object parameters)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintDbGetCurrentTableFilter32(this._hJob, ref filter, ref parameters));
                    break;
                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintDbGetCurrentTableFilter64(this._hJob, ref filter, ref parameters));
                    break;
                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }


        /**
		*@brief Returns the current table name
		*
		*@returnsTable name or an error code
		*@returns String Table name or an error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*
		*This function can be used in the *LlPrint events* (- Callback in VB.NET) such as LlPrintDbOpenTable (- Callback in VB.NET) to find out the name of the current table.
		*
		*List projects can contain nested tables. Referencing LlPrintDbGetCurrentTable(0) within a subtable event results in the subtable's name. LlPrintDbGetCurrentTable(1) includes the full path.
		**/
        public string LlPrintDbGetCurrentTable()
        {
            return LlPrintDbGetCurrentTable(false);
        }

        /*
         <summary>
         Returns the name of the current database relation
         
         @see
         LlDbAddTableRelation obsolete since version 17.0.
         *
         *@returns Relation string or error code
         *@returns String Relation
         *@retval E_INVLLHANDLE Invalid List & Label instance
         *
         This function can be used in the *LlPrint events* (- Callback in VB.NET) such as LlPrintDbOpenTable (- Callback in VB.NET) to find out the name of the database relation currently active. For example the "hcustomers.cont_cust_id = customers.cust_id" string is returned in the example below. (Hint: For debugging purposes you could call LlPrintSetOption(LL_PRINT_USEKEYGROUPITERATOR, LL_TRUE), which will drop any SQL constraints and return all customer records.)
         
         * Example:
         Table relations for List projects must be defined at runtime using LlDbAddTableRelation. Parent/child/grandchild/etc. relationships are handled automatically.
         
         [code for vb6]
         Const TABLES = 2
         Table(0) = "hcustomers"
         Table(1) = "customers"
         Call LlDefineFieldExt(LL_x, "HCompanyName", "hcustomers.cust_name", LL_TEXT, 0)
         Call LlDefineFieldExt(LL_x, "CompanyName", "customers.cust_name", LL_TEXT, 0)
         
         	' Define tables
         Call LlDbAddTable(LL_x, Table(0), 0)
         Call LlDbAddTable(LL_x, Table(1), 0)
         
         	' Define relations
         Call LlDbAddTableRelation(LL_x, Table(0), Table(1), "TableRel", "cust_id", "hcusts_cust_id")
         
         	' Create and display a list
         Do While LlDefineLayout(LL_x, LL_DEMO_DLL, ExePath & "\lldemo.dll", _
         	"Table/field demo", LL_PROJECT_LIST, 0) = LL_WRN_REPRINT_DATA
         Loop
         ' ...
         [code]
         
         Alternatively, you can utilize any database table in your report by using the long or short path to the database table.
         
         @see
         LlDbAddTableRelation obsolete since version 17.0.
         </summary>
        */
        public string LlPrintDbGetCurrentTableRelation()
        {
            System.Text.StringBuilder buffer = new System.Text.StringBuilder(256);

            LlCore.ProcessType ptCurrent = LlCore.CurrentProcessType;
            switch (ptCurrent)
            {
                case LlCore.ProcessType.pt32Bit:
                    {
                        int nResult = NativeMethods.LlPrintDbGetCurrentTableRelation32(this._hJob, buffer, buffer.Capacity);
                        if ((nResult == -44))
                        {
                            buffer = new System.Text.StringBuilder(NativeMethods.LlPrintDbGetCurrentTableRelation32(this._hJob, null, 0));
                            LLException.CheckReturn(NativeMethods.LlPrintDbGetCurrentTableRelation32(this._hJob, buffer, buffer.Capacity));
                        }
                        else
                        {
                            LLException.CheckReturn(nResult);
                        }
                        break;
                    }

                case LlCore.ProcessType.pt64Bit:
                    {
                        int nResult = NativeMethods.LlPrintDbGetCurrentTableRelation64(this._hJob, buffer, buffer.Capacity);
                        if ((nResult == -44))
                        {
                            buffer = new System.Text.StringBuilder(NativeMethods.LlPrintDbGetCurrentTableRelation64(this._hJob, null, 0));
                            LLException.CheckReturn(NativeMethods.LlPrintDbGetCurrentTableRelation64(this._hJob, buffer, buffer.Capacity));
                        }
                        else
                        {
                            LLException.CheckReturn(nResult);
                        }
                        break;
                    }

                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }

            return buffer.ToString();
        }

        /**
		*@brief Returns the current sortorder name
		*
		*@returns Sort order name or an error code
		*@returns String Sort order name
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*
		*This function can be used in the LlPrint events (- Callback in VB.NET) such as LlPrintDbOpenTable (- Callback in VB.NET)
		*to find out the name of the database sort order currently active.
		**/
        public string LlPrintDbGetCurrentTableSortOrder()
        {
            System.Text.StringBuilder buffer = new System.Text.StringBuilder(256);

            LlCore.ProcessType ptCurrent = LlCore.CurrentProcessType;
            switch (ptCurrent)
            {
                case LlCore.ProcessType.pt32Bit:
                    {
                        int nResult = NativeMethods.LlPrintDbGetCurrentTableSortOrder32(this._hJob, buffer, buffer.Capacity);
                        if ((nResult == -44))
                        {
                            buffer = new System.Text.StringBuilder(NativeMethods.LlPrintDbGetCurrentTableSortOrder32(this._hJob, null, 0));
                            LLException.CheckReturn(NativeMethods.LlPrintDbGetCurrentTableSortOrder32(this._hJob, buffer, buffer.Capacity));
                        }
                        else
                        {
                            LLException.CheckReturn(nResult);
                        }
                        break;
                    }

                case LlCore.ProcessType.pt64Bit:
                    {
                        int nResult = NativeMethods.LlPrintDbGetCurrentTableSortOrder64(this._hJob, buffer, buffer.Capacity);
                        if ((nResult == -44))
                        {
                            buffer = new System.Text.StringBuilder(NativeMethods.LlPrintDbGetCurrentTableSortOrder64(this._hJob, null, 0));
                            LLException.CheckReturn(NativeMethods.LlPrintDbGetCurrentTableSortOrder64(this._hJob, buffer, buffer.Capacity));
                        }
                        else
                        {
                            LLException.CheckReturn(nResult);
                        }
                        break;
                    }

                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }

            return buffer.ToString();
        }


        /**
		*@brief Returns the number of root tables
		*
		*@returns Table count or an error code
		*@returns Number of root tables
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_RUNTIME
		*
		*This function can be used in the LlPrintDbOpenTable event to find out
		*how many tables are defined.
		**/
        public int LlPrintDbGetRootTableCount()
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    return NativeMethods.LlPrintDbGetRootTableCount32(this._hJob);

                case LlCore.ProcessType.pt64Bit:
                    return NativeMethods.LlPrintDbGetRootTableCount64(this._hJob);

                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }


        #endregion LlPrint Database Events

        #endregion Database functions

        #region Used identifiers

        /**
		 <summary>
		 Returns LlIdentifierType.Variables, LlIdentifierType.Fields and LlIdentifierType.ChartFields used by a print project file.
		 
		 *@param projectFile List & Label print project file
		 *
		 *@returns Array of ListString with identifiers or a Variant with the error code
		 *@retval E_INVLLHANDLE Invalid List & Label instance
		 *@retval E_RUNTIME
		 *@retval E_INVFILE
		 *@retval E_INVARGUMENT
		 *
		 *@returns String[] Identifiers

		 </summary>
		*/
        public List<string> LlGetUsedIdentifiers(string projectFile)
        {
            return LlGetUsedIdentifiers(projectFile, LlIdentifierType.Variables | LlIdentifierType.Fields | LlIdentifierType.ChartFields, false);
        }

        /**
		*@overloads LlGetUsedIdentifiers
		*
		*@brief Returns the identifiers of the specified type used by a print project file.
		*
		*@param projectFile List & Label print project file
		*@param identifierType Identifiers retrieved
		*
		*@returns Array of ListString with identifiers or a Variant with the error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_RUNTIME
		*@retval E_INVFILE
		*@retval E_INVARGUMENT
		*
		*@returns String[] Identifiers
		**/
        public List<string> LlGetUsedIdentifiers(string projectFile, LlIdentifierType identifierType)
        {
            return LlGetUsedIdentifiers(projectFile, identifierType, false);
        }


        /**
		*@internal @brief Returns the identifiers of the specified type used by a print project file.
		*
		*@param projectFile List & Label print project file
		*@param identifierType Identifiers retrieved
		*@param preserveCase Indicates wether returned identifiers should keep their case or be pure upper case. Default: pure upper case if vars are case insensitive.
		*
		*@returns Array of ListString with identifiers or a Variant with the error code
		*@retval E_INVLLHANDLE Invalid List & Label instance
		*@retval E_RUNTIME
		*@retval E_INVFILE
		*@retval E_INVARGUMENT
		*
		*@returns String[] Identifiers
		**/
        internal List<string> LlGetUsedIdentifiers(string projectFile, LlIdentifierType identifierType, bool preserveCase)
        {
            object result = new object();
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlGetUsedIdentifiersExV32(_hJob, projectFile, (int)identifierType, ref result));
                    break;
                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlGetUsedIdentifiersExV64(_hJob, projectFile, (int)identifierType, ref result));
                    break;
                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
            List<string> idents = new List<string>();
            if (result is object[] names) {
                foreach (object name in names) {
                    if (varsCaseSensitive || preserveCase) {
                        idents.Add(name.ToString());
                    } else {
                        idents.Add(name.ToString().ToUpperInvariant());
                    }
                }
            }
            DataProvider dp = m_Parent.DataSource as DataProvider;
            if (dp != null && dp.IsParametrized && dp.ParameterBinder != null) {
                ReadOnlyCollection<string> paramIdents = dp.ParameterBinder.GetUsedIdentifiers(identifierType);
                if (paramIdents != null) {
                    foreach (string ident in paramIdents) {
                        if (!idents.Contains(ident)) {
                            idents.Add(ident);
                        }
                    }
                }
            }
            return idents;
        }

        #endregion
        #endregion
        #endregion

        #region Dlg line editor specific routines

        internal void LlDesignerProhibitEditingObject(string objectName)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlDesignerProhibitEditingObject32(_hJob, objectName));
                    break;
                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlDesignerProhibitEditingObject64(_hJob, objectName));
                    break;
                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        public void LlDlgEditLine(IntPtr handle, ref string formulaText, LlFieldType returnType, string title, bool useFields)
        {
            LlDlgEditLine(handle, ref formulaText, (int)returnType, title, useFields);
        }

        public void LlDlgEditLine(IntPtr handle, ref string formulaText, int returnType, string title, bool useFields)
        {
            this.InitDataSourceEtc();
            if (this.m_Parent.DesignerWorkspace.ProhibitedFunctions.Count > 0)
            {
                this.m_Parent.Core.LlDesignerProhibitFunction(string.Empty);
                foreach (string prohibitedFunction in this.m_Parent.DesignerWorkspace.ProhibitedFunctions)
                {
                    this.m_Parent.Core.LlDesignerProhibitFunction(prohibitedFunction);
                }
            }
            try {
                int optionState = (int)this.LlGetOption(LlOption.AddVarsToFields);
                if (useFields)
                {
                    this.LlSetOption(LlOption.AddVarsToFields, 1);
                }
                System.Text.StringBuilder formula = new System.Text.StringBuilder(formulaText, DefaultBufferSize);
                int result;
                switch(LlCore.CurrentProcessType)
                {
                    case LlCore.ProcessType.pt32Bit:
                        result = NativeMethods.LlDlgEditLineEx32(this._hJob, handle, formula, formula.Capacity, returnType, title, useFields, IntPtr.Zero);
                        break;
                    case LlCore.ProcessType.pt64Bit:
                        result = NativeMethods.LlDlgEditLineEx64(this._hJob, handle, formula, formula.Capacity, returnType, title, useFields, IntPtr.Zero);
                        break;
                    default:
                        throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
                }
                if (useFields)
                {
                    this.LlSetOption(LlOption.AddVarsToFields, optionState);
                }
                formulaText = formula.ToString();
                LLException.CheckReturn(result);
            }
            finally
            {
                this.m_Parent.RemoveLLXBase(true);
            }
        }
        #endregion

        #region Project properties
        internal int LlProjectFindAndReplace(string searchText, string replaceText, LlFindAndReplaceOptions options, ProjectBase project)
        {
            this.CurrentlySearchedDomProject = project;
            int retVal;
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    {
                        retVal = NativeMethods.LlProjectFindAndReplace32(_hJob, searchText, replaceText, (uint)options);
                        break;
                    }

                case ProcessType.pt64Bit:
                    {
                        retVal = NativeMethods.LlProjectFindAndReplace64(_hJob, searchText, replaceText, (uint)options);
                        break;
                    }

                default:
                    {
                        throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
                    }
            }

            this.CurrentlySearchedDomProject = null;
            LLException.CheckReturn(retVal);
            return retVal;
        }

        internal bool DomActive { get; private set; }

        /**
		 <summary>
		 Open a List & Label project

		 *@param projectType Project type
		 *@param projectFile Project file path
		 *@param flags Flags
		 *
		 *@returns 0 or an error code
		 *@retval E_INVLLHANDLE Invalid List & Label instance
		 *@retval E_RUNTIME
		 *@retval E_NOT_FOUND
		 *@retval E_INVOPERATION
		 *
		 *@p flags contains flags which can be a combination of:
		 *@li @refLiProjectOpenFlags.None (no special option)
		 *@li @refLiProjectOpenFlags.DefinitionErrorTolerant(Allow to open "damaged" projects)
		 *@li @refLiProjectOpenFlags.AllowDbFilters (Allow linear, standard and report filter instead of SQL filter)
		 </summary>
		*/
        public int LlProjectOpen(LlProject projectType, string projectFile, int flags)
        {
            this.DomActive = true;
            if (this.m_Parent != null)
            {
                if(this.m_Parent.NeedsDataStructureUpdate)
                {
                    this.InitDataSourceEtc(projectType);
                }
                else {
                    this.m_Parent.UpdateLLXBase(true);
                }
            }
            int retVal = -1;

            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    retVal = NativeMethods.LlProjectOpen32(_hJob, Convert.ToInt32(projectType), projectFile, flags);
                    break;
                case ProcessType.pt64Bit:
                    retVal = NativeMethods.LlProjectOpen64(_hJob, Convert.ToInt32(projectType), projectFile, flags);
                    break;
                default:
                    throw new System.PlatformNotSupportedException("Platform not supported by List & Label");
            }
            LLException.CheckReturn(retVal);
            return retVal;
        }

        private StreamPropertyCache StreamPropertyCache { get; set; }

        /**
		* <summary>
		* Open a List & Label project from a stream
		*
		*@param projectType The project type, e.g. LlProject.List
		*@param projectStream The stream that holds the ll file
		*/
        public int LlProjectOpen(LlProject projectType, Stream projectStream, int flags)
        {
            return LlProjectOpen(projectType, projectStream, (Stream)null, flags);
        }

        /**
		*@brief Open a List & Label project from a stream
		*
		*@param projectType The project type, e.g. LlProject.List
		*@param projectStream The stream that holds the ll file (.lst, .lbl, .crd)
		*@param printerSettingsStream The stream that holds the respective .lpt file
		*/
        public int LlProjectOpen(LlProject projectType, Stream projectStream, Stream printerSettingsStream, int flags)
        {
            if (projectStream is null)
            {
                throw new ArgumentNullException("projectStream");
            }

            string printerSettingsFile = "";
            string projectFile = StreamSerializationHelper.StreamToFile(projectStream, @"llstream", this.m_Parent.FileExtensions.GetFileExtension(projectType, LlFileType.Project), true);
            if (printerSettingsStream is object)
            {
                printerSettingsFile = StreamSerializationHelper.StreamToFile(printerSettingsStream, projectFile, this.m_Parent.FileExtensions.GetFileExtension(projectType, LlFileType.PrinterSettings), false);
            }

            this.StreamPropertyCache = new StreamPropertyCache()
            {
                PrinterSettingsFile = printerSettingsFile,
                PrinterSettingsStream = printerSettingsStream,
                ProjectFile = projectFile,
                ProjectStream = projectStream
            };

            return this.LlProjectOpen(projectType, projectFile, flags);
        }
        #endregion

        #region Datasource
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public bool SkipInitDataSource { get; set; }

        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public bool BitmapCaching {
            get {
                return _bitmapCaching;
            }

            set {
                _bitmapCaching = value;
                Fields.BitmapCaching = value;
                Variables.BitmapCaching = value;
                ChartFields.BitmapCaching = value;
            }
        }

        private void InitDataSourceEtc()
        {
            this.InitDataSourceEtc(this.m_Parent.AutoProjectType);
        }
        internal void InitDataSourceEtc(LlProject projectType)
        {
            if (!SkipInitDataSource)
            {
                if (m_Parent?.DataSource != null)
                {
                    IDataProvider dataProvider = this.m_Parent.GetDataProvider();
                    if (this.m_Parent.DataBindingMode != DataBindingMode.NoAutomaticBindings) {
                        if (dataProvider != null) {
                            if (this.m_Parent.AutoMasterMode != AutoMasterMode.NoAutoMasterMode) {
                                this.m_Parent.NeedsDataStructureUpdate = false;
                                switch (projectType) {
                                    case LlProject.List:
                                        m_Parent.PassDataStructureFromRelationalDataSource(dataProvider, true);
                                        break;
                                    case LlProject.Label:
                                    case LlProject.Card:
                                        DisposableTable disposableTable = null;
                                        try {
                                            if (string.IsNullOrEmpty(m_Parent.DataMember)) {
                                                disposableTable = DisposableTable.GetDisposableTable(dataProvider.Tables[0]);
                                            }
                                            else {
                                                disposableTable = DisposableTable.GetDisposableTable(dataProvider.GetTable(m_Parent.DataMember));
                                            }
                                            if (disposableTable is null) {
                                                throw new LL_BadDatabaseStructure_Exception("DataMember table not found in datasource or no table exists at all.");
                                            }

                                            LlTableOptions tableOptions = m_Parent.GetOptionsForTable(disposableTable.Table);
                                            this.LlDbAddTable(disposableTable.TableName, tableOptions);

                                            m_Parent.DefineSortOrders(disposableTable.Table);

                                            using (IEnumerator<ITableRow> enumerator = disposableTable.Rows.GetEnumerator()) {
                                                if (enumerator != null && enumerator.MoveNext()) {
                                                    m_Parent.DefineData(dataProvider, enumerator.Current, -1);
                                                }
                                                else {
                                                    m_Parent.DefineData(dataProvider, disposableTable.SchemaRow, -1);
                                                }
                                            }

                                            m_Parent.OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(true, false));
                                        }
                                        finally {
                                            DisposableTable.TryDispose(ref disposableTable);
                                        }
                                        break;
                                }
                            }
                        }
                    }
                }
            }
            if (m_Parent != null) {
                this.m_Parent.UpdateLLXBase(true);
            }
        }
        #endregion
    }
}
