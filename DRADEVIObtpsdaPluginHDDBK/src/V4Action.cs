namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
    /// <summary>
    /// The actions the viewer runs; the host's ActionId names one of them.
    /// </summary>
    public enum V4Action
    {
        Backup = 0,
        Restore = 1
    }

    /// <summary>
    /// Whether a viewer runs for an action (see <see cref="V4CommandHelper.GetActionState"/>).
    /// </summary>
    public enum ActionState
    {
        None = 0,
        Executing = 1
    }

    /// <summary>
    /// The NotificationID argument of an OnNotifyMessage command.
    /// </summary>
    public enum NotificationID
    {
        ActivateWindow = 1,
        ChangeAppContext = 2,
        ConfirmQuit = 3,
        ForceExit = 4,
        ApplicationExit = 6
    }
}
