namespace MELVALOR.Net
{
    /// <summary>
    /// メッセージ受信イベントのデリゲート
    /// </summary>
    public delegate void MessageReceiveHandler(object sender, MessageArgs e);
}
