#!/bin/bash
# Stand-in for the ticket printer (a device): starts CUPS with a CUPS-PDF queue named PDF, the default printer.
# Every page printed to it lands as a PDF file in $PDF_DIR (default /tmp/pdf).
PDF_DIR=${PDF_DIR:-/tmp/pdf}
mkdir -p "$PDF_DIR" && chmod 1777 "$PDF_DIR"
sed -i -e "s|^#\?Out .*|Out $PDF_DIR|" -e "s|^#\?AnonDirName .*|AnonDirName $PDF_DIR|" /etc/cups/cups-pdf.conf
pgrep -x cupsd >/dev/null || cupsd
for i in $(seq 40); do lpstat -r >/dev/null 2>&1 && break; sleep 0.25; done
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -v cups-pdf:/ -E -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd
lpadmin -d PDF
