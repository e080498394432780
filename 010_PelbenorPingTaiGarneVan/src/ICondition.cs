namespace Pelbenor.PingTai.GarneVan
{
    /// <summary>
    /// A search field of the pickers (CaptionTextBox, CaptionRangeTextBox): its part of the WHERE clause, empty
    /// when the field is left blank. Util.GetWhereCondition joins them.
    /// </summary>
    public interface ICondition
    {
        string GetCondition();
    }

    /// <summary>The folders of a mailbox; t_MailBody.FType holds the value (2 = sent, MailLoader.FlagMailBodySend).</summary>
    public enum MailDataTypeEnum
    {
        接收 = 1,
        已发送 = 2,
        未发送 = 3
    }
}
