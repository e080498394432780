namespace Pelbenor.PingTai.PelbeNorPublicEnum
{
    /// <summary>
    /// How a CaptionTextBox compares its text with its field in a search condition: equal, starts with
    /// (Like 'x%') or contains (Like '%x%').
    /// </summary>
    public enum ConditionTypeEnum
    {
        Equal,
        Like,
        AllLike
    }

    /// <summary>
    /// 021's globals and enums under the name 010 gives them (Pelbenor.PingTai.PelbeNorPublicEnum.PelbeNorEnum.g_...);
    /// every member is 021's own.
    /// </summary>
    public class PelbeNorEnum : Pelbenor.PingTai.PelbeNorEnum
    {
    }
}
