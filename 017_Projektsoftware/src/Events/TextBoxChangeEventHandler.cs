/*
 * Declares a delegate for handlers that take a sender and EventArgs.
 */
using System;

namespace Projektsoftware.Events
{
    public delegate void ComboBoxSelectedIndexChangedEventHandler(object sender, EventArgs e);
}
