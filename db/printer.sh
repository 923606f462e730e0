#!/usr/bin/env bash
# No printer exists here: starts Debian's CUPS with its cups-pdf queue ("PDF") and makes it the
# default, so the error list printed with F6 lands as a PDF under /var/spool/cups-pdf/ANONYMOUS
# (or ~/PDF). Needs: apt-get install cups printer-driver-cups-pdf
set -euo pipefail
pgrep -x cupsd >/dev/null || /usr/sbin/cupsd
for i in $(seq 20); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.5; done
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -E -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd 2>/dev/null || lpadmin -p PDF -E -v cups-pdf:/ -m everywhere
lpadmin -d PDF
lpstat -d
