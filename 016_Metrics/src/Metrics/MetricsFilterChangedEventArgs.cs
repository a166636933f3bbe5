/*
 * Event data carrying the EmailsFilter for a metrics filter change. The filter can also be
 * replaced after construction.
 */
using System;

namespace Metrics
{
    public class MetricsFilterChangedEventArgs : EventArgs
    {
        EmailsFilter m_filter;

        public MetricsFilterChangedEventArgs(EmailsFilter filter)
        {
            this.Filter = filter;
        }

        public EmailsFilter Filter
        {
            get { return m_filter; }
            set { m_filter = value; }
        }
    }
}
