#!/usr/bin/env bash
# Starts the applications: builds if needed, lays out /, /ContentUpdate, /ContentProperty and /Survey
# under run/sites (web/, the parts' markup, artifacts/bin), makes a fresh database, starts the SQL Server
# stand-in, fastcgi-mono-server4 and nginx. Ctrl-C stops all three.
#   ./start.sh            build, start, wait for Ctrl-C
#   ./start.sh --detach   start and return (./start.sh stop ends it); used by test.sh
# Ports: HTTP_PORT (8080), SQL_PORT (1433), FCGI_PORT (9000).
set -u
cd "$(dirname "$0")"; ROOT=$PWD
RUN=${RUN:-$ROOT/run}; HTTP_PORT=${HTTP_PORT:-8080}; SQL_PORT=${SQL_PORT:-1433}; FCGI_PORT=${FCGI_PORT:-9000}
export MONO_IOMAP=all

stop() {
  [ -f $RUN/nginx.pid ] && kill $(cat $RUN/nginx.pid) 2>/dev/null
  for p in fastcgi sqlserver; do [ -f $RUN/$p.pid ] && kill $(cat $RUN/$p.pid) 2>/dev/null; rm -f $RUN/$p.pid; done
  sleep 1
}
if [ "${1:-}" = stop ]; then stop; exit 0; fi
detach=0; [ "${1:-}" = --detach ] && detach=1
stop
[ "${NO_BUILD:-}" = 1 ] || ./build.sh || exit 1

# the applications
rm -rf $RUN/sites; mkdir -p $RUN/sites $RUN/logs $RUN/data $RUN/mail $RUN/sites/ContentUpdate/support_files $RUN/sites/ContentUpdate/XML
ln -s XML $RUN/sites/ContentUpdate/xml  # 013's XML exchange writes /XML/ and lists /xml/: one folder, as on Windows
for app in root ContentUpdate ContentProperty Survey; do
  d=$RUN/sites/$app; mkdir -p $d/bin; cp -r web/$app/. $d/
  cp artifacts/bin/*.dll $d/bin/ 2>/dev/null
  sed -i "s/127\.0\.0\.1,1433/127.0.0.1,$SQL_PORT/g; s|@RUN@|$RUN|g; s|@HTTP_PORT@|$HTTP_PORT|g" $d/web.config
done
# the back end's uploads under the template path /ContentUpdate/files/ are the public site's /files/ (its Server.MapPath
# maps no path of another application); the back end's folder stands under the public web root (webpath), as deployed
mkdir -p $RUN/sites/ContentUpdate/files && ln -s ../ContentUpdate/files $RUN/sites/root/files && ln -s ../ContentUpdate $RUN/sites/root/
# the pages' templates (property Template, templates/start.aspx), which AddPart and the editor map from tool/, are the
# public site's
mkdir -p $RUN/sites/ContentUpdate/tool && ln -s ../../root/templates $RUN/sites/ContentUpdate/tool/templates
# the web's image folder (CU setting ImageFolder), the folder of the FTP uploads (FileFtpPath) and the newsletters'
# attachments (NLAttachementPath)
mkdir -p $RUN/sites/root/templates/images $RUN/ftp $RUN/sites/root/mail/attachement
# each MVC application keeps its own controllers: the other's would be scanned by its area and controller registration
rm -f $RUN/sites/Survey/bin/RenmenexContentPropertyWeb.dll $RUN/sites/ContentProperty/bin/RenmenexSurveyManagementUI.dll
set -f
grep -v '^#' web/apps.txt | while read -r src app dest names; do
  [ -n "$src" ] || continue
  if [ -n "$names" ]; then   # only these files of the folder (a folder whose markup goes to several places)
    for n in $names; do (cd $src && find . -maxdepth 1 -type f -name "$n" -exec install -D -m 644 {} "$RUN/sites/$app/$dest/{}" \;); done
    continue
  fi
  (cd $src && find . -type f \( -name '*.aspx' -o -name '*.ascx' -o -name '*.asmx' -o -name '*.ashx' -o -name '*.master' -o -name '*.asax' -o -name '*.js' -o -name '*.css' -o -name '*.config' -o -name '*.cshtml' \) \
     -exec install -D -m 644 {} "$RUN/sites/$app/$dest/{}" \;)
done
set +f

# the database: fresh from db/, and the SQL Server stand-in
SQLS="mono artifacts/sqlserver/SqlServerStandIn.exe --db $ROOT/db --database $RUN/data/cu.sqlite"
$SQLS --init > $RUN/logs/dbinit.log 2>&1 || { cat $RUN/logs/dbinit.log; exit 1; }
# the seed's addresses of this machine (the CU settings such as webpath, the public site's folder; 024's PDF template and
# card payment return; 013's newsletter delivery; 019's profile address): its port and run folder
python3 -c "import sqlite3,sys;c=sqlite3.connect(sys.argv[1]);[c.execute('UPDATE %s SET %s=replace(replace(%s,\'@HTTP_PORT@\',?),\'@RUN@\',?)'%(t,k,k),sys.argv[2:]) for t,k in (('Template_PDF','DocumentPath'),('Template_PDF','SaveFolder'),('SHOP_SETTINGS','shop_setting_value'),('CU_SETTINGS','cu_value'),('OBJ_PROP_VALUE','[value]'),('LONGTEXT','[value]'))];c.commit()" $RUN/data/cu.sqlite $HTTP_PORT $RUN
$SQLS --port $SQL_PORT > $RUN/logs/sqlserver.log 2>&1 &
echo $! > $RUN/sqlserver.pid

# fastcgi-mono-server4 and nginx
apps="/:$RUN/sites/root,/ContentUpdate:$RUN/sites/ContentUpdate,/ContentProperty:$RUN/sites/ContentProperty,/Survey:$RUN/sites/Survey"
fastcgi-mono-server4 --applications=$apps --socket=tcp:127.0.0.1:$FCGI_PORT --loglevels=Standard --logfile=$RUN/logs/fastcgi.log > $RUN/logs/fastcgi.out 2>&1 &
echo $! > $RUN/fastcgi.pid
sed "s|@RUN@|$RUN|g; s|@HTTP_PORT@|$HTTP_PORT|g; s|@FCGI_PORT@|$FCGI_PORT|g" web/nginx.conf > $RUN/nginx.conf
nginx -c $RUN/nginx.conf -p $RUN || { stop; exit 1; }

for i in $(seq 1 60); do curl -s -o /dev/null http://127.0.0.1:$HTTP_PORT/ && break; sleep 1; done
echo "public site:      http://127.0.0.1:$HTTP_PORT/"
echo "CU back end:      http://127.0.0.1:$HTTP_PORT/ContentUpdate/"
echo "ContentProperty:  http://127.0.0.1:$HTTP_PORT/ContentProperty/"
echo "Survey:           http://127.0.0.1:$HTTP_PORT/Survey/"
echo "SQL Server stand-in: 127.0.0.1,$SQL_PORT   logs: $RUN/logs"
[ $detach = 1 ] && exit 0
trap 'stop; exit 0' INT TERM
echo "Ctrl-C stops them."
while sleep 3600; do :; done
