/*
 * Routes wrapper exceptions to the registered callback, or to a message box when none is set, and
 * defines the exception for native setup failures.
 */
using System;
using System.Windows.Forms;

namespace Zwicker
{
    public static class exceptionHandler
    {
        public static void handleException(I_Zwicker_Wrapper_Callbacks callback, Exception exception)
        {
            if(callback != null) callback.exceptionOccured(exception);
            else MessageBox.Show(exception.Message);
        }
        public class ZwickerExceptions : ApplicationException
        {
            public ZwickerExceptions(string message) : base(message) { }
        }
    }
}
