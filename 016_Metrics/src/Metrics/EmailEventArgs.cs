/*
 * Event data carrying the ID of the email an event refers to.
 */
using System;

namespace Metrics
{
    public class EmailEventArgs : EventArgs
    {
        int m_emailID;

        public EmailEventArgs(int emailID)
        {
            this.EmailID = emailID;
        }

        public int EmailID
        {
            get { return m_emailID; }
            set { m_emailID = value; }
        }
    }
}
