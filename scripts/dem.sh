#!/usr/bin/env bash
# Starts DEM on a DoIt file: bash scripts/dem.sh DOIT_FILE [DATA_FOLDER]
# with the model centre's services stand-in on DATA_FOLDER (by default /tmp/dem-data, a copy of
# example/dem/data made when it is missing), the mail
# relay stand-in (mails into /tmp/dem-mail/new) and a PDF printer (into ~/PDF) where they are not
# running. DEM runs from 001_DEM/src/bin/Debug/net48, with the viewer and merge tool stand-ins.
set -e
doit=$(realpath "$1")
cd "$(dirname "$0")/.."
[ -n "$2" ] || [ -d /tmp/dem-data ] || cp -r example/dem/data /tmp/dem-data
data=$(realpath "${2:-/tmp/dem-data}")
source scripts/setup.sh
if ! dpkg -s cups printer-driver-cups-pdf >/dev/null 2>&1; then
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq cups printer-driver-cups-pdf >/dev/null
fi
pgrep -x cupsd >/dev/null || { cupsd; sleep 2; }
lpstat -d 2>/dev/null | grep -q PDF || { lpadmin -p PDF -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_noopt.ppd -E && lpadmin -d PDF; }
pgrep -f "aiosmtpd -n -l 127.0.0.1:25" >/dev/null ||
    (/usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:25 -c aiosmtpd.handlers.Mailbox /tmp/dem-mail >/dev/null 2>&1 &)
dotnet build -v q 001_DEM/src/DEM.vbproj >/dev/null
dotnet build -v q stubs/ModelCentre/ModelCentre.vbproj >/dev/null
pgrep -f ModelCentre.exe >/dev/null ||
    (mono stubs/ModelCentre/bin/Debug/net48/ModelCentre.exe "$data" >/tmp/modelcentre.log 2>&1 &)
sleep 1
cd 001_DEM/src/bin/Debug/net48
mono DEM.exe "$doit"
