#!/bin/sh
# Builds the site, copies it to /var/www/visitor and (re)starts Apache with mod_mono on
# http://127.0.0.1:8080/ (run setup.sh once before).
set -e
cd "$(dirname "$0")"
dotnet build VisitorManagementSystem.vbproj -nologo -v q
rm -rf /var/www/visitor && mkdir -p /var/www/visitor
cp -r Global.asax Web.config Views App_Data bin /var/www/visitor/
chown -R www-data: /var/www/visitor
a2dismod -q mod_mono_auto >/dev/null; a2enmod -q mod_mono >/dev/null
cp apache/visitor.conf /etc/apache2/conf-enabled/visitor.conf
apache2ctl stop 2>/dev/null || true
sleep 1
apache2ctl start
for i in $(seq 60); do curl -s -o /dev/null http://127.0.0.1:8080/ && break; sleep 1; done
