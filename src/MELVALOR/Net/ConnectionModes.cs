namespace MELVALOR.Net
{
    /// <summary>
    /// FTP接続モード列挙型
    /// </summary>
    public enum ConnectionModes
    {
        /// <summary>
        /// PORTモードで接続
        /// </summary>
        Active=0,
        /// <summary>
        /// PASVモードで接続
        /// </summary>
        Passive=1,
        /// <summary>
        /// EPSVモードで接続
        /// </summary>
        ExtendedPassive=2
    }
}
