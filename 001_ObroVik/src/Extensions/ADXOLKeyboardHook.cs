/*
 * Filters keystrokes for an Outlook host, deciding for each key whether it goes on to the host or
 * is consumed. Each callback resets lockMessage and the filter action and reads modifier states
 * from AuditKeys. It then tries routes in order: a focused web browser control, copy and paste
 * chords, the search keys, the arrow keys, and finally modifier, function, Alt+letter, Tab and
 * Return keys. A consumed key still calls the next hook, but with zero parameters, and returns 1;
 * any other key passes its original parameters on. The key sets depend on the parent's host
 * version, fixed in the constructor.
 */
using System;
using System.Windows.Forms;
using System.Diagnostics;

namespace ObroVik.Extensions
{
    internal class ADXOLKeyboardHook : OBDELIXKeyboardHook
    {
        const int HC_ACTION = 0;

        internal Keys[] SearchArrow = new Keys[]
                                          {
                                              Keys.Back, Keys.Left, Keys.Right, Keys.Up, Keys.Down
                                          };

        internal Keys[] SearchKeys = new Keys[]
                                         {
                                             Keys.End, Keys.Home, Keys.Prior, Keys.Next, Keys.Delete, Keys.Escape
                                         };

        internal Keys[] webBrowserIngnoredKeys = new Keys[]
                                                    {
                                                        Keys.Back, Keys.Left, Keys.Right, Keys.Up, Keys.Down,
                                                        Keys.End, Keys.Home, Keys.Prior, Keys.Next, Keys.Delete,
                                                        Keys.Tab
                                                    };

        ADXOLHook fParent;

        public ADXOLKeyboardHook(ADXOLHook parent)
        {
            fParent = parent;
            // Other versions keep the defaults. 2003 adds Space to the search keys; 2010 also
            // moves Back and the arrows into the search keys and empties SearchArrow, so there the
            // arrows take the search-key path and can be consumed.
            switch (fParent.HostVersion)
            {
                case OBDELIXHostVersion.v2003:
                    SearchKeys = new Keys[]
                                     {
                                          Keys.End, Keys.Home, Keys.Prior, Keys.Next, Keys.Delete, Keys.Escape, Keys.Space
                                     };
                    break;
                case OBDELIXHostVersion.v2010:
                    SearchKeys = new Keys[]
                                     {
                                         Keys.End, Keys.Home, Keys.Prior, Keys.Next, Keys.Delete,
                                         Keys.Escape, Keys.Space,
                                         Keys.Back, Keys.Left, Keys.Right, Keys.Up, Keys.Down
                                     };
                    SearchArrow = new Keys[] { };
                    break;
            }
        }

        /// <summary>
        /// Hands the key to the WebBrowser control that owns the focus through
        /// PreProcessControlMessage. It returns true, meaning the caller should discard the key,
        /// always for the keys in webBrowserIngnoredKeys and otherwise only for a copy or paste
        /// chord. Focus inside Silverlight content or outside any WebBrowser returns false without
        /// forwarding anything.
        /// </summary>
        private bool ProcessWebBrowser(IntPtr wParam, IntPtr lParam, bool CopyPasteOperation)
        {
            Keys vkKey = (Keys)wParam.ToInt32();
            IntPtr focusHandle = WindowsAPI.GetFocus();

            Message keyMessage = new Message();
            keyMessage.HWnd = focusHandle;
            keyMessage.LParam = lParam;
            keyMessage.WParam = wParam;
            keyMessage.Msg = 0x0100; //WM_KEYDOWN
            keyMessage.Result = IntPtr.Zero;

            //Silverlight content handles its own keys
            if (Utils.GetWindowClassName(focusHandle) == "MicrosoftSilverlight")
                return false;

            Control webBrowser = Utils.GetWebBrowserFromChildHandle(focusHandle);
            if (webBrowser == null)
                return false;

            AuditKeyState keyState = AuditKeys[vkKey].State;
            // The message type follows the current key state: pressed gives WM_KEYDOWN and
            // released gives WM_KEYUP.
            if (keyState == AuditKeyState.csPressed)
                keyMessage.Msg = 0x0100; //WM_KEYDOWN
            else if (keyState == AuditKeyState.csReleased)
                keyMessage.Msg = 0x0101; //WM_KEYUP

            webBrowser.PreProcessControlMessage(ref keyMessage);

            if (Array.IndexOf(webBrowserIngnoredKeys, vkKey) >= 0)
                return true;
            return CopyPasteOperation;
        }

        protected override int CallbackFunction(int code, IntPtr wParam, IntPtr lParam)
        {
           try
            {
                lockMessage = false;
                keyFilterAction = OBDELIXKeyFilterAction.SendToObdelixForm;

                // Only the low 32 bits of each parameter are kept, so a 64-bit IntPtr fits in an
                // int.
                int vkCode = (int)((long)wParam & 0xFFFFFFFF);
                int keyCode = (int)((long)lParam & 0xFFFFFFFF);
                           
                if (code == HC_ACTION)
                {
                    Keys vkKey = (Keys)vkCode;
                    // Each modifier flag ignores the modifier's own keystroke: pressing Alt alone
                    // gives AltPressed false, while holding Alt and pressing F gives true.
                    bool AltPressed = AuditKeys[Keys.Menu].State == AuditKeyState.csPressed && vkKey != Keys.Menu;
                    bool ShiftPressed = AuditKeys[Keys.ShiftKey].State == AuditKeyState.csPressed && vkKey != Keys.ShiftKey;
                    bool ControlPressed = AuditKeys[Keys.ControlKey].State == AuditKeyState.csPressed && vkKey != Keys.ControlKey;
                    bool AltPressedOnly = AltPressed == true && ShiftPressed == false && ControlPressed == false;
                    bool FunctionKeysAndOthers = (((vkKey >= Keys.F1) && (vkKey <= Keys.F24)) || (vkKey == Keys.Delete) || (vkKey == Keys.Insert));
                    bool NeedCustomControlKeysPreProcessing = AltPressed || ShiftPressed || ControlPressed || FunctionKeysAndOthers;
                    // True whenever any modifier is held; with no modifier, true only for F1 to
                    // F24, Delete and Insert.
                    bool NeedTextChangingCheck = (AltPressed || ShiftPressed || ControlPressed) == false ? FunctionKeysAndOthers : true;
                    // True only for the D0 to Z range with Alt held alone: Alt+F is true,
                    // Ctrl+Alt+F is false.
                    bool NeedAlphabetAndDigitProcessing = ((vkKey >= Keys.D0) && (vkKey <= Keys.Z)) ? AltPressedOnly : false;
                    //Can't call TranslateMessage, so it is must
                    bool UseCurrentThreadForCopyPasteOperationOnly = ((vkKey == Keys.C) || (vkKey == Keys.V) || (vkKey == Keys.X)) ? (AuditKeys[Keys.ControlKey].State == AuditKeyState.csPressed) : false;
                    // The copy/paste set is Ctrl+C, Ctrl+V, Ctrl+X, and Insert with Ctrl or Shift.
                    UseCurrentThreadForCopyPasteOperationOnly = (UseCurrentThreadForCopyPasteOperationOnly || (vkKey == Keys.Insert && ((AuditKeys[Keys.ControlKey].State == AuditKeyState.csPressed) || (AuditKeys[Keys.ShiftKey].State == AuditKeyState.csPressed))));                    

                    // A focused web browser gets the first chance; if it does not ask for a
                    // discard, the key falls through to the routes below.
                    if (Utils.IsWebBrowser(WindowsAPI.GetFocus()))
                    {
                        if (ProcessWebBrowser(wParam, lParam, UseCurrentThreadForCopyPasteOperationOnly))
                        {
                            //Call the next hook
                            WindowsAPI.CallNextHookEx(HookHandle, code, IntPtr.Zero, IntPtr.Zero);
                            return 1; //discard the message  
                        }
                    }
                    if (UseCurrentThreadForCopyPasteOperationOnly)
                    {
                        // Copy/paste chords go to custom pre-processing first and reach
                        // ProcessKeyAction only if that did not consume them.
                        lockMessage = PreProcessCustomKey(vkCode, keyCode, AltPressed); //msg prehandling
                        if (!lockMessage)
                        {
                            lockMessage = ProcessKeyAction(vkCode, keyCode);
                        }
                    }
                    else if (Array.IndexOf(SearchKeys, vkKey) >= 0)
                    {
                        if (ProcessKeyAction(vkCode, keyCode))
                        {
                            // Escape is never consumed here, even when handled, so the host still
                            // receives it.
                            if (vkKey != Keys.Escape)
                                lockMessage = true;
                        }                            
                    }
                    else
                    {
                        // The ProcessArrowAction result is ignored, so arrow keys always reach the
                        // host.
                        if (Array.IndexOf(SearchArrow, vkKey) >= 0)
                        {
                            //process arrow keys only
                            ProcessArrowAction(vkCode, keyCode);
                            //Let ObdelixForm catch arrow Keys message(s), but not to block them in the current hook
                        }
                        else
                        {
                            // Tab and Return without a modifier are only pre-processed:
                            // NeedTextChangingCheck is false for them, so the filter and
                            // ProcessKeyAction below are skipped.
                            if (NeedCustomControlKeysPreProcessing || 
                                NeedAlphabetAndDigitProcessing||
                                (vkKey == Keys.Tab) || 
                                (vkKey == Keys.Return) //WebBrowser,RichTextBox,Memo
                                )
                            { 
                                lockMessage = PreProcessCustomKey(vkCode, keyCode, AltPressed); //msg prehandling
                                if (!lockMessage && NeedTextChangingCheck)
                                {
                                    // The key event is filled and filtered only while a form
                                    // handle is recorded, and ProcessKeyAction runs only when the
                                    // filter answers SendToObdelixForm.
                                    if (fFormHandle != IntPtr.Zero) //if ObdelixForm is active only
                                    {
                                        obdelixKeyEvent.Alt = AltPressed;
                                        obdelixKeyEvent.Control = ControlPressed;
                                        obdelixKeyEvent.Shift = ShiftPressed;
                                        obdelixKeyEvent.KeyCode = vkKey;
                                        obdelixKeyEvent.State = AuditKeys[vkKey].State;
                                        obdelixKeyEvent.KeyValue = keyCode;
                                        keyFilterAction = GetKeyFilterAction();
                                        if(keyFilterAction == OBDELIXKeyFilterAction.SendToObdelixForm)
                                            lockMessage = ProcessKeyAction(vkCode, keyCode);
                                    }
                                }
                            }
                        }
                    }
                }

                if (lockMessage)  
                {
                    //Call the next hook
                    WindowsAPI.CallNextHookEx(HookHandle, code, IntPtr.Zero, IntPtr.Zero);
                    return 1; //discard the message  
                }

                return WindowsAPI.CallNextHookEx(HookHandle, code, wParam, lParam);
            }
            catch (Exception ex)
            {
                Log.AddException(ex.Message, 
                    string.Format("ADXOLKeyboardHook.CallbackFunction code = {0}, wParam = {1},  lParam = {2} \n{3}",
                                                      new object[] { code, wParam, lParam, ex.StackTrace }));
                // Any exception is logged with the code, the parameters and the stack trace, and
                // the callback returns 0 without calling the next hook.
                return new int();
            }
        }
    }
}
