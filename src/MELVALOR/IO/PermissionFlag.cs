using System;

namespace MELVALOR.IO
{
    /// <summary>
    /// パーミッション属性フラグ
    /// </summary>
    [Flags]
    public enum PermissionFlag
    {
        /// <summary>
        /// 読み込み可
        /// </summary>
        Readable=4,
        /// <summary>
        /// 書き込み可
        /// </summary>
        Writable=2,
        /// <summary>
        /// 実行可
        /// </summary>
        Executable=1,
        /// <summary>
        /// 権限なし
        /// </summary>
        none=0
    }
}
