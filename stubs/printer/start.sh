#!/bin/bash
# 代替: 実プリンターの代わりに CUPS + cups-pdf の既定キュー「PDF」を用意する。
# 印刷したページは印刷したユーザーの $HOME/PDF/ に PDF ファイルとして出る（root なら /root/PDF/）。起動済みなら何もしない。
set -e
running() { lpstat -r 2>/dev/null | grep -q "scheduler is running"; }
if ! running; then
    mkdir -p /run/cups
    cupsd
    for i in $(seq 50); do running && break; sleep 0.2; done
fi
if ! lpstat -p PDF >/dev/null 2>&1; then
    PPD=$(lpinfo -m | awk '$1 ~ /CUPS-PDF_opt\.ppd$/ {print $1; exit}')
    lpadmin -p PDF -v cups-pdf:/ -E -m "${PPD:-lsb/usr/cups-pdf/CUPS-PDF_opt.ppd}"
fi
[ "$(lpstat -d 2>/dev/null)" = "system default destination: PDF" ] || lpadmin -d PDF
