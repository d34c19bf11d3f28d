#!/usr/bin/env bash
# Starts the SQL Server stand-in: MariaDB (the data), a Kerberos KDC for integrated logins (realm
# PELLELIX.LOCAL, principals for this user and MSSQLSvc/localhost, and a ticket from kinit), and the
# TDS endpoint on 127.0.0.1:1433; loads the product database stand-in and 016's logging schema into
# database Pellelix. Login for SQL authentication: pellelix / Pellelix1!
# Needs mariadb-server, krb5-kdc, krb5-admin-server and krb5-user (.ci/run installs them) and a build.
set -euo pipefail
cd "$(dirname "$0")/../.."
export MONO_IOMAP=all
REALM=PELLELIX.LOCAL USER_NAME=$(id -un) PASSWORD='Pellelix1!'

if ! mysqladmin ping --silent >/dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  mysqld_safe --bind-address=127.0.0.1 >/dev/null 2>&1 &
  for i in $(seq 60); do mysqladmin ping --silent >/dev/null 2>&1 && break; sleep 1; done
fi
mysql <<SQL
CREATE DATABASE IF NOT EXISTS Pellelix;
CREATE USER IF NOT EXISTS 'pellelix'@'localhost' IDENTIFIED BY '$PASSWORD';
CREATE USER IF NOT EXISTS 'pellelix'@'127.0.0.1' IDENTIFIED BY '$PASSWORD';
GRANT ALL ON \`Pellelix%\`.* TO 'pellelix'@'localhost';
GRANT ALL ON \`Pellelix%\`.* TO 'pellelix'@'127.0.0.1';
SQL
mysql Pellelix < stubs/SqlServer/Pellelix.sql
mysql Pellelix < 016_StandardOISLogging/sql/STANDARD_OIS_LOGGING.sql

if ! grep -q "$REALM" /etc/krb5.conf 2>/dev/null; then
  cat > /etc/krb5.conf <<CONF
[libdefaults]
  default_realm = $REALM
  dns_canonicalize_hostname = false
  rdns = false
  qualify_shortname = ""
  dns_lookup_kdc = false
[realms]
  $REALM = {
    kdc = 127.0.0.1
    admin_server = 127.0.0.1
  }
[domain_realm]
  localhost = $REALM
CONF
fi
if [ ! -f /var/lib/krb5kdc/principal ]; then
  kdb5_util create -s -r "$REALM" -P "$PASSWORD" >/dev/null
fi
for principal in "$USER_NAME" MSSQLSvc/localhost:1433 MSSQLSvc/localhost; do
  kadmin.local -q "getprinc $principal" 2>/dev/null | grep -q Principal: || kadmin.local -q "addprinc -pw $PASSWORD $principal" >/dev/null 2>&1
done
pgrep -x krb5kdc >/dev/null || krb5kdc
echo "$PASSWORD" | kinit "$USER_NAME" >/dev/null

if ! (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null; then
  nohup mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe 1433 127.0.0.1 pellelix "$PASSWORD" > /tmp/sqlserver-stand-in.log 2>&1 &
  for i in $(seq 30); do (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null && break; sleep 1; done
fi
(exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null || { echo "SQL Server stand-in did not start"; cat /tmp/sqlserver-stand-in.log; exit 1; }
echo "SQL Server stand-in ready on 127.0.0.1:1433 (database Pellelix)"
