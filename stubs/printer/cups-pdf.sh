#!/bin/sh
# Stand-in for the user's printer, which the program needs in order to start: starts CUPS when it
# isn't running, and adds a cups-pdf queue "PDF" (jobs land as PDFs in ~/PDF) as the default.
if ! lpstat -r 2>/dev/null | grep -q "is running"; then
    cupsd
    i=0
    until lpstat -r 2>/dev/null | grep -q "is running" || [ $i -ge 50 ]; do sleep 0.2; i=$((i + 1)); done
fi
lpstat -v PDF >/dev/null 2>&1 || lpadmin -p PDF -E -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd
lpadmin -d PDF
