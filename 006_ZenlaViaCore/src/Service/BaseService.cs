/*
 * Base class for the services that gives each one two click events and methods to raise them;
 * raising an event with no subscribers does nothing.
 */
using System;
using ZenlaVia.Core.Log;

namespace ZenlaVia.Core.Service
{
    public class BaseService
    {
        public delegate void OnClickMouseDelegate(string eventCode, object data, object sender, EventArgs e);
        public delegate void OnClickMouseDelegateForLogin(string eventCode, object data, object sender, EventArgs e,string username,string password,string command,string bdipCode);


        public event OnClickMouseDelegate OnClickMouse = null;
        public event OnClickMouseDelegateForLogin OnClickMouseForLogin = null;

        /// <summary>
        /// The optional arguments let callers raise the event with only an event code, with the
        /// rest left null.
        /// </summary>
        public void OnClickMouseInvoke(string eventCode, object data = null, object sender = null, EventArgs e = null)
        {
            if (this.OnClickMouse != null)
            {
                this.OnClickMouse(eventCode, data, sender, e);
            }
        }

        /// <summary>
        /// Passes the login fields, password and bdipCode included, to subscribers unchanged,
        /// alongside the usual event arguments.
        /// </summary>
        public void OnClickMouseInvokeForLogin(string eventCode, object data, object sender, EventArgs e, string username, string password, string command, string bdipCode)
        {
            if (this.OnClickMouseForLogin != null)
            {
                this.OnClickMouseForLogin(eventCode, data, sender, e,username,password,command,bdipCode);
            }
        }
    }
}
