#!/usr/bin/env bash
# Starts a MariaDB server of its own on 127.0.0.1:3307 (a fresh data folder in /tmp/rewardpoint-db)
# and creates the database rewardpoint from src/RewardPoint.sql, for the user reward (password reward).
set -e
cd "$(dirname "$0")/.."
command -v mariadbd >/dev/null || { apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y mariadb-server; }
DATA=/tmp/rewardpoint-db
if [ -f "$DATA/pid" ]; then PID=$(cat "$DATA/pid"); kill "$PID" 2>/dev/null || true; while kill -0 "$PID" 2>/dev/null; do sleep 0.2; done; fi
rm -rf "$DATA" && mkdir -p "$DATA"
mariadb-install-db --no-defaults --user=root --datadir="$DATA" >"$DATA/install.log"
mariadbd --no-defaults --user=root --datadir="$DATA" --socket="$DATA/sock" --pid-file="$DATA/pid" --bind-address=127.0.0.1 \
  --port=3307 --skip-name-resolve --lower-case-table-names=1 </dev/null >"$DATA/log" 2>&1 &
SQL="mariadb --no-defaults -uroot --socket=$DATA/sock"
for i in $(seq 60); do $SQL -e 'SELECT 1' >/dev/null 2>&1 && break; sleep 1; done
$SQL -e "CREATE DATABASE rewardpoint; CREATE USER reward@'127.0.0.1' IDENTIFIED BY 'reward';
  GRANT ALL ON rewardpoint.* TO reward@'127.0.0.1';"
$SQL rewardpoint < src/RewardPoint.sql
