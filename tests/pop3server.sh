#!/usr/bin/env bash
# The POP3 server for the mail reader (007)'s tests and runs: Debian's dovecot (package dovecot-pop3d) on
# 127.0.0.1 port 11110, one account (user "tester", password "tenfoot") whose mailbox holds the three test
# mails below. Each run writes the configuration, puts the mailbox back to those three mails and starts the
# server, or leaves it running (reloaded if its configuration changed). Run as root: dovecot drops to its
# own users and reads the mail as "nobody". "pop3server.sh fill" only puts the mailbox back and checks that
# the server answers: the tests run that before each test that reads or deletes mail.
set -euo pipefail
dir=/tmp/tenfoot-pop3
port=11110
mkdir -p "$dir/run" "$dir/home"
cat > "$dir/dovecot.conf.new" <<EOF
protocols = pop3
listen = 127.0.0.1
base_dir = $dir/run
log_path = $dir/dovecot.log
ssl = no
disable_plaintext_auth = no
mail_location = maildir:~/Maildir
passdb {
  driver = passwd-file
  args = scheme=PLAIN $dir/users
}
userdb {
  driver = static
  args = uid=$(id -u nobody) gid=$(id -g nobody) home=$dir/home/%u
}
service pop3-login {
  inet_listener pop3 {
    port = $port
  }
  inet_listener pop3s {
    port = 0
  }
}
EOF
echo "tester:{PLAIN}tenfoot" > "$dir/users"
chmod 644 "$dir/users"

# The mailbox, afresh: files named by time so that the server numbers them in this order
box=$dir/home/tester/Maildir
rm -rf "$dir/home/tester"
mkdir -p "$box/cur" "$box/new" "$box/tmp"
mail() { sed 's/$/\r/' > "$box/new/$1.M1P1.tenfoot"; }
mail 1700000001 <<'EOF'
From: Test Sender <sender@example.com>
To: Tester <tester@example.com>
Subject: Welcome to the test server
Date: Tue, 14 Nov 2023 22:13:21 +0000
Message-ID: <1@tenfoot.test>
Content-Type: text/plain; charset=us-ascii

Hello from the test POP3 server.
This is the first test mail.
EOF
mail 1700000002 <<'EOF'
From: =?UTF-8?Q?Sender_aus_Z=C3=BCrich?= <greetings@example.com>
To: tester@example.com
Subject: =?UTF-8?Q?Gr=C3=BC=C3=9Fe_aus_K=C3=B6ln?=
Date: Wed, 15 Nov 2023 09:30:00 +0100
Message-ID: <2@tenfoot.test>
MIME-Version: 1.0
Content-Type: text/plain; charset=UTF-8
Content-Transfer-Encoding: quoted-printable

Sch=C3=B6ne Gr=C3=BC=C3=9Fe, das kostet 10 =E2=82=AC.
EOF
mail 1700000003 <<'EOF'
From: Reporter <reporter@example.com>
To: tester@example.com
Subject: Report with an attachment
Date: Thu, 16 Nov 2023 18:00:00 +0000
Message-ID: <3@tenfoot.test>
MIME-Version: 1.0
Content-Type: multipart/mixed; boundary="b1"

--b1
Content-Type: text/plain; charset=ISO-8859-1
Content-Transfer-Encoding: base64

Vm9pbOAgbGUgcmFwcG9ydCBkZSBsJ+l06S4K
--b1
Content-Type: text/plain; name="notes.txt"
Content-Disposition: attachment; filename="notes.txt"

Notes for the report.
--b1--
EOF
chown -R nobody:"$(id -gn nobody)" "$dir/home"

# Start the server, or reload it when it runs with another configuration
if [ "${1:-}" = fill ]; then
    :
elif [ -f "$dir/run/master.pid" ] && kill -0 "$(cat "$dir/run/master.pid")" 2>/dev/null; then
    if ! cmp -s "$dir/dovecot.conf.new" "$dir/dovecot.conf"; then
        mv "$dir/dovecot.conf.new" "$dir/dovecot.conf"
        kill -HUP "$(cat "$dir/run/master.pid")"
    fi
else
    mv "$dir/dovecot.conf.new" "$dir/dovecot.conf"
    dovecot -c "$dir/dovecot.conf"
fi
for _ in $(seq 50); do
    (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null && exit 0
    sleep 0.1
done
echo "The POP3 server does not answer on 127.0.0.1:$port: start it with tests/pop3server.sh (see $dir/dovecot.log)" >&2
exit 1
