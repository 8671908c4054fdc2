#!/usr/bin/env bash
# Installs Mono, Xvfb and MariaDB, starts MariaDB, creates the database and user of src/App.config, loads the schema, runs the tests.
set -e
cd "$(dirname "$0")/.."
apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -yq mono-complete xvfb mariadb-server >/dev/null
service mariadb start
mysql -e "create database if not exists oedb; create user if not exists oeuser@localhost identified by 'oepass'; grant all on oedb.* to oeuser@localhost"
mysql oedb < src/schema.sql
xvfb-run -a dotnet test tests --blame-hang-timeout 5m
