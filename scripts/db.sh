#!/bin/sh
# Installs MariaDB when it is missing, starts it, creates the database and user that the settings name
# (SqlServer, SqlBaseDados, SqlUser, SqlPassword in the example client's config) and loads GestArm's
# tables, the ERP stand-in's tables, GestArm's views and procedures and the sample company.
#   scripts/db.sh           set up and load (needs root for the install and the first start)
#   scripts/db.sh --reload  drop and load the database again, as the settings' user (what the tests do)
set -e
cd "$(dirname "$0")/.."
CONFIG=examples/GestArmClient/App.config
setting() { sed -n "s/.*key=\"$1\" value=\"\([^\"]*\)\".*/\1/p" "$CONFIG"; }
HOST=$(setting SqlServer); DB=$(setting SqlBaseDados); USR=$(setting SqlUser); PASS=$(setting SqlPassword)

if [ "$1" != "--reload" ]; then
  if ! command -v mariadbd >/dev/null 2>&1; then
    apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mariadb-server mariadb-client >/dev/null
  fi
  mysqladmin ping >/dev/null 2>&1 || service mariadb start >/dev/null
  mysql -uroot -e "CREATE USER IF NOT EXISTS '$USR'@'localhost' IDENTIFIED BY '$PASS';
    GRANT ALL ON \`$DB\`.* TO '$USR'@'localhost';"
fi

mysql -h "$HOST" -u "$USR" -p"$PASS" -e "DROP DATABASE IF EXISTS \`$DB\`; CREATE DATABASE \`$DB\` CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;"
cat brameRel/sql/schema.sql stubs/erp/schema.sql $(ls brameRel/sql/*.sql | grep -v schema.sql) stubs/erp/sample.sql | mysql --default-character-set=utf8mb4 -h "$HOST" -u "$USR" -p"$PASS" "$DB"
