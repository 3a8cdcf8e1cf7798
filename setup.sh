#!/bin/sh
# One-time setup on this machine (as root): the MariaDB database and its user, the registry
# values that Util.GetConnectionString reads, and the vbnc command for the views.
# Settings: DB_SERVER (default 127.0.0.1), DB_USER, DB_PASSWORD, DB_SEED, ENV_LABEL (default PROD).
set -e
cd "$(dirname "$0")"
DB_SERVER=${DB_SERVER:-127.0.0.1}
DB_USER=${DB_USER:-vms}
DB_PASSWORD=${DB_PASSWORD:-VmsPass1}
DB_SEED=${DB_SEED:-VisitorSeed}
ENV_LABEL=${ENV_LABEL:-PROD}

if ! mysqladmin ping >/dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql: /run/mysqld
  (mysqld_safe >/dev/null 2>&1 &)
  for i in $(seq 30); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
fi
mysql -e "CREATE DATABASE IF NOT EXISTS dbo CHARACTER SET utf8mb4;
  CREATE OR REPLACE USER '$DB_USER'@'localhost' IDENTIFIED BY '$DB_PASSWORD';
  CREATE OR REPLACE USER '$DB_USER'@'127.0.0.1' IDENTIFIED BY '$DB_PASSWORD';
  GRANT ALL ON dbo.* TO '$DB_USER'@'localhost', '$DB_USER'@'127.0.0.1';
  GRANT SELECT ON mysql.proc TO '$DB_USER'@'localhost', '$DB_USER'@'127.0.0.1';"
mysql dbo < App_Data/VisitorDB.sql

# Mono keeps HKLM in files: key A\B is the folder a/b holding values.xml.
REG=/etc/mono/registry/LocalMachine/software/priralin.jp
ENCRYPTED=$(printf %s "$DB_PASSWORD" | openssl enc -des-ede-ecb -K "$(printf %s "$DB_SEED" | md5sum | cut -c1-32)" -nosalt | base64)
mkdir -p $REG/visitormanagementsystem $REG/env
cat > $REG/visitormanagementsystem/values.xml <<XML
<values><value name="DBServer" type="string">$DB_SERVER</value><value name="DBPort" type="string"></value><value name="DBName" type="string">dbo</value><value name="DBUser" type="string">$DB_USER</value><value name="DBEncryptedSeedKey" type="string">$DB_SEED</value><value name="DBEncryptedPassword" type="string">$ENCRYPTED</value></values>
XML
echo "<values><value name=\"Label\" type=\"string\">$ENV_LABEL</value></values>" > $REG/env/values.xml
chmod -R a+rX /etc/mono/registry

dotnet restore VisitorManagementSystem.vbproj >/dev/null
mkdir -p /usr/local/lib/vbc
cp -r ~/.nuget/packages/microsoft.net.compilers.toolset/4.14.0/tasks/net472/. /usr/local/lib/vbc/
install -m 755 stubs/vbnc /usr/local/bin/vbnc
