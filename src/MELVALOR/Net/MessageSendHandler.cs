namespace MELVALOR.Net
{
    /// <summary>
    /// メッセージ送信イベントのデリゲート
    /// </summary>
    public delegate void MessageSendHandler(object sender, MessageArgs e);
}
