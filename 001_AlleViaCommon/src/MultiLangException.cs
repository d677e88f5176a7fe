/*
 * Base for localized exceptions. Message looks up text from the LRS singleton in the "Exceptions"
 * section, keyed by the concrete type's name, and appends any details in brackets; Severity
 * defaults to ERROR.
 */
using System;
using AlleVia.Common.Messaging;

namespace AlleVia.Common
{
    //wyjątki zlokalizowane
    public abstract class MultiLangException : Exception
    {
        protected string m_details = "";
        public MSG.Type Severity = MSG.Type.ERROR;

        public MultiLangException() : base() {}

        public MultiLangException(string details) : base()
        {
            this.m_details = details;
        }

        public override string Message
        {
            get
            {
                string s = Singleton<LRS>.Instance["Exceptions", GetType().Name, GetType().Name];
                if (!string.IsNullOrEmpty(m_details))
                    s += " [" + m_details + "]";
                return s;
            }
        }
    }
}
