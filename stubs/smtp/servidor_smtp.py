#!/usr/bin/python3
# Stand-in for the mail server that the program sends to (SMTPConnection: the registration mail of
# frmRegistro and the notes of frmEnvioNotas): Debian's python3-aiosmtpd on 127.0.0.1:25, each mail
# received written as one file into the Maildir named by the first argument (its "new" folder).
# The program sends its XML body as one line, longer than the 1000 characters that aiosmtpd
# accepts by default (mail servers of the time took longer lines), so the limit is raised here.
#   /usr/bin/python3 stubs/smtp/servidor_smtp.py /tmp/correo &
import os
import sys

from aiosmtpd.main import main
from aiosmtpd.smtp import SMTP

buzon = sys.argv[1]
for carpeta in ("tmp", "new", "cur"):
    os.makedirs(os.path.join(buzon, carpeta), exist_ok=True)
SMTP.line_length_limit = 1 << 20
main(["-n", "-l", "127.0.0.1:25", "-c", "aiosmtpd.handlers.Mailbox", buzon])
