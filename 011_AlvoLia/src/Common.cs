namespace AlvoLia
{
    // The Excel add-in shares the Outlook library's helpers (its officePlugin.config and ribbon)
    // and the PowerPoint add-in's picture converter.
    public class Common : EldaVia.Common
    {
    }

    public class FileList : EldaVia.FileList
    {
    }

    public class Action : EldaVia.Action
    {
    }

    public class PictureConverter : CalvinorPPTPlugin_x64.PictureConverter
    {
    }
}
