/*
 * Runs several commands in order as one command on the parent's socket and timeout. It stops at
 * the first child that fails and takes over that child's ErrorException. While each child runs,
 * its send and receive messages are re-raised through this pack's own events and EventQueue, so
 * listeners on the pack see all child traffic.
 */
using System.Collections;
using MELVALOR.Net.DataConnection;
namespace MELVALOR.Net.Command
{
    /// <summary>
    ///     複数のコマンドを同時に実行するためのクラスを提供します。
    /// </summary>
    internal class
    CommandPack
        : CommandBase
    {

        /// <summary>
        /// CommandPackのコンストラクタです。引数は継承クラスを指定するか、
        /// 派生クラスで実行コマンドを配列に挿入する形となります。
        /// </summary>
        /// <param name="Commands">
        /// 複数にまとめられたコマンドの配列
        /// </param>
        public CommandPack ( params CommandBase[] Commands )
            : base ( false )
        {
            // The params array is copied into an ArrayList. Derived classes that use the protected
            // constructor fill the list with AddCommand instead.
            this._Commands = new ArrayList ( Commands );
        }

        protected CommandPack ()
            : base ( false )
        {
            this._Commands = new ArrayList ();
        }

        /// <summary>
        /// Children run in the order they were added. For example, LISTLoader adds the connection
        /// command before LIST.
        /// </summary>
        protected ArrayList _Commands;

        protected void AddCommand ( CommandBase command )
        {
            this._Commands.Add ( command );
        }

        protected override bool CommandExecution ()
        {
            foreach ( CommandBase command in this._Commands )
            {
                // Handlers are attached only for the duration of one child's run. Removal works
                // because a new delegate for the same method and target compares equal to the one
                // added.
                command.MessageSend +=
                    new MessageSendHandler ( this.Command_MessageSend );
                command.MessageReceive +=
                    new MessageReceiveHandler ( this.Command_MessageReceive );
                this.ExecutionRelay ( command );
                command.MessageSend -=
                    new MessageSendHandler ( this.Command_MessageSend );
                command.MessageReceive -=
                    new MessageReceiveHandler ( this.Command_MessageReceive );
                // Children after a failed one are never run. An empty list makes the pack succeed.
                if ( command.CommandError )
                {
                    this._ErrorException = command.ErrorException;
                    return false;
                }
            }
            return true;
        }

        private void Command_MessageSend ( object sender , MessageArgs e )
        {
            this.OnMessageSend ( e );
        }
        private void Command_MessageReceive ( object sender , MessageArgs e )
        {
            this.OnMessageReceive ( e );
        }

    }
}
