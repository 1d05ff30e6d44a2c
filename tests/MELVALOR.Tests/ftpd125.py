"""FTP server for TransferTests, run as: python3 ftpd125.py PORT FOLDER USER PASSWORD.
Debian's pyftpdlib (python3-pyftpdlib) answers a transfer whose passive data connection is
already open with 125, where vsftpd says 150. NLST's ls-style options are skipped, as its LIST
already does."""
import sys
from pyftpdlib.authorizers import DummyAuthorizer
from pyftpdlib.handlers import FTPHandler
from pyftpdlib.servers import FTPServer


class Handler(FTPHandler):
    def pre_process_command(self, line, cmd, arg):
        if cmd == 'NLST' and arg.startswith('-'):
            arg = arg.split(' ', 1)[1] if ' ' in arg else ''
        FTPHandler.pre_process_command(self, line, cmd, arg)


port, folder, user, password = sys.argv[1:]
Handler.authorizer = DummyAuthorizer()
Handler.authorizer.add_user(user, password, folder, perm='elradfmw')
FTPServer(('127.0.0.1', int(port)), Handler).serve_forever()
