namespace App.Validation
{
    /// <summary>
    /// What an entry stands for: a supply or part, or the kind of alert row it came from. Unknown
    /// is the value of a new entry.
    /// </summary>
    public enum OidKind
    {
        Unknown,
        None,
        TonerBlack,
        TonerCyan,
        TonerMagenta,
        TonerYellow,
        TonerWhite,
        TonerClear,
        Drum,
        DrumBlack,
        DrumCyan,
        DrumMagenta,
        DrumYellow,
        DrumWhite,
        DrumClear,
        Belt,
        Fuser,
        WasteToner,
        Oil,
        Stapler,
        Puncher,
        AntiStaticBrush,
        PattingRoller,
        Device,
        Special,
        Notice,
        Extended,
        PlainInteger,
        PlainObjectId,
        PlainIpAddress,
        PlainGauge32,
        PlainCounter64,
        PlainNoSuchInstance,
        FormattedInteger,
        FormattedObjectId,
        FormattedIpAddress,
        FormattedGauge32,
        FormattedCounter64,
        FormattedNoSuchInstance
    }
}
