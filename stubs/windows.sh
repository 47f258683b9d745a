#!/usr/bin/env bash
# Stand-in for the Windows machine that The Web Blocker runs on. Here a Windows path is one file
# name in the working folder, so this lays out FOLDER as the install folder and drive C: the
# program, lists\*, the two .bat files, the hosts file, a profile folder C:\users\<user> and a
# ProfileList key (in a Mono registry kept in FOLDER) for each USER; then it starts the program.
# Later runs keep the lists files, the registry and the services folder, so changes stay.
# Usage: stubs/windows.sh FOLDER [USER...]   (default USER: the current account)
set -e
top=$(cd "$(dirname "$0")/.." && pwd)
out="$top/TheWebBlocker/bin/Debug/net48"
[ -f "$out/TheWebBlocker.exe" ] || dotnet build "$top/WebBlocker.slnx" >&2
folder=${1:?usage: stubs/windows.sh FOLDER [USER...]}
shift
[ $# -gt 0 ] || set -- "$(id -un)"
mkdir -p "$folder"
cd "$folder"
cp "$out"/*.exe "$out"/*.dll "$out"/*.bat .
for f in "$out"/lists/*; do cp -n "$f" "lists\\${f##*/}"; done
cp -n /etc/hosts 'c:\windows\system32\drivers\etc\hosts'
mkdir -p 'c:\users\public' 'C:\users/Public' 'C:\users/Default'
export MONO_REGISTRY_PATH="$PWD/registry"
profiles="$MONO_REGISTRY_PATH/LocalMachine/software/microsoft/windows nt/currentversion/profilelist"
n=1000
for user; do
  n=$((n + 1))
  mkdir -p "C:\\users/$user" "$profiles/s-1-5-21-$n"
  echo "<values><value name=\"ProfileImagePath\" type=\"string\">C:\\Users\\$user</value></values>" > "$profiles/s-1-5-21-$n/values.xml"
done
exec mono TheWebBlocker.exe
