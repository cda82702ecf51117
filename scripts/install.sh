#!/usr/bin/env bash
# Installs the Debian packages CAMS runs on: Mono with fastcgi-mono-server4, nginx and PostgreSQL.
set -euo pipefail
export DEBIAN_FRONTEND=noninteractive
apt-get update -q
apt-get install -y -q mono-complete mono-fastcgi-server4 nginx-light postgresql
