/*
 * Declares two delegate types whose handlers each receive one string identifier.
 */
namespace Projektsoftware.Events
{
    public delegate void NewDataEventHandler(string USB_ID);
    public delegate void SaveUSBStickEventHandler(string USB_ID);
}
