# Sourced by the other scripts: installs what the machine lacks, points the mail relay's name at
# this machine, starts the X display, and sets what Mono needs.
packages="mono-complete xvfb python3-aiosmtpd"
if ! dpkg -s $packages >/dev/null 2>&1; then
    apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $packages >/dev/null
fi
grep -q "smtprelay.example" /etc/hosts || echo "127.0.0.1 smtprelay.example" >> /etc/hosts
export DISPLAY=:99
if ! pgrep -x Xvfb >/dev/null; then
    (Xvfb :99 -screen 0 1024x768x24 >/dev/null 2>&1 &)
    sleep 1
fi
export MONO_IOMAP=all
