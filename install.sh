#!/usr/bin/env bash
# Installs from Debian's packages what the program, its stand-ins and the tests need under Mono.
set -eu
pkgs="mono-runtime libmono-system-windows-forms4.0-cil libmono-system-data4.0-cil libmono-sqlite4.0-cil
  libmono-system-runtime4.0-cil libmono-system-runtime-serialization4.0-cil xvfb xauth xdg-utils
  mariadb-server fonts-droid-fallback"
dpkg -s $pkgs >/dev/null 2>&1 && exit 0
export DEBIAN_FRONTEND=noninteractive
apt-get update -q >/dev/null
apt-get install -y -q $pkgs >/dev/null
