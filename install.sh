#!/bin/sh
# Installs what the machine needs beside the .NET SDK: Mono, the web host, Xvfb and gcc.
set -e
apt-get update
DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete mono-fastcgi-server4 nginx-light xvfb xauth gcc curl
