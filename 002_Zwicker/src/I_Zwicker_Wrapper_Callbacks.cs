/*
 * Lets a host receive exceptions and messages from the Zwicker wrapper.
 */
using System;
using System.Windows.Forms;

namespace Zwicker
{
    public interface I_Zwicker_Wrapper_Callbacks
    {
        void exceptionOccured(Exception exception);
        void messageOutput(String message);
    }
}
