/*
 * Runs a login dialogue driven by an IFtpLogon implementation. Each round passes the last server
 * text to FtpLogon.Connection, which decides whether to continue and what line to send. The
 * server's reply text then becomes the input to the next round. The loop ends when Connection
 * returns false, and the result is whatever FtpLogon.Logon reports. Unlike the other commands
 * here, it passes true for CanCommandCancel.
 */
using MELVALOR.Net.DataConnection;
namespace MELVALOR.Net.Command
{
    /// <summary>
    /// 
    ///     Logonのコマンドクラスを提供します。
    /// 
    /// </summary>
    internal class
    Logon
        : CommandBase
    {
        private readonly string _ConnectionResponse;
        private readonly IFtpLogon _FtpLogon;

        /// <summary>
        /// Logonのコンストラクタです。引数はIFtpLogonインターフェースの
        /// 継承インスタンスと、サーバーへの接続連と必要なサーバーからの応答を渡します。
        /// CommandBaseの設定の代わりにキャンセルを有効にします。
        /// </summary>
        /// <param name="FtpLogon">
        /// 継承したIFtpLogonの派生インスタンス
        /// </param>
        /// <param name="ConnectionResponse">
        /// ソケットの接続が終了してサーバーが返した初期値
        /// </param>
        public Logon ( IFtpLogon FtpLogon , string ConnectionResponse )
            : base ( true )
        {
            this._FtpLogon = FtpLogon;
            this._ConnectionResponse = ConnectionResponse;
        }

        protected override bool CommandExecution ()
        {
            string connectionMessage = this._ConnectionResponse;
            while ( true )
            {
                // The first round uses the text given to the constructor. A null text at any round
                // fails without setting ErrorException.
                if ( connectionMessage == null ) { return false; }
                string sendMessage , logMessage;
                if ( ! this._FtpLogon.Connection (
                    connectionMessage , out sendMessage , out logMessage ) )
                { break; }
                // Clearing before each send leaves only this round's reply in MessageText, and
                // lets the wait stop on the new reply instead of an earlier finished one.
                this._Response.Clear ();
                // logMessage is the text that appears in the log instead of sendMessage.
                if ( ! this.Send ( sendMessage , logMessage ) )
                {
                    // The exception carries an empty command string rather than the line that was
                    // sent.
                    this._ErrorException = new CommandException (
                        this._Response
                        , string.Empty
                        , "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。" );
                    return false;
                }
                connectionMessage = this._Response.MessageText;
            }
            // Connection returning false only ends the dialogue. Success is decided by the Logon
            // property.
            return this._FtpLogon.Logon;
        }
    }
}
