#!/usr/bin/env bash
# Starts the suite the way an installed copy starts: builds it if needed, writes the registry values
# the installer would write, starts the database service (038, under mono-service) where the programs
# look for it, then the main menu (039) - under a private Xvfb when there is no display.
#   ./start.sh [main-menu switches, e.g. /DEBUGFILE]
set -u
cd "$(dirname "$0")"
root=$PWD
install=$root/install
bin=$install/Bin
export MONO_IOMAP=all

[ -f "$bin/ECTMainMenu.exe" ] || dotnet build ECT.sln -c Release -nologo -v q -clp:ErrorsOnly || exit 1

# The data folders an installer lays down next to the programs. The code names USER and DEVICE in
# either case (one folder each on Windows): the other spelling is a link.
mkdir -p "$install/USER" "$install/DEVICE" "$install/Workspace" "$install/lang" "$install/Doc"
[ -e "$install/User" ] || ln -s USER "$install/User"
[ -e "$install/Device" ] || ln -s DEVICE "$install/Device"

# Mono keeps the registry in files (HKLM in /etc/mono/registry, HKCU in ~/.mono/registry). The
# installer's values: the install folder, its language (1033 English, 1040 Italian), the
# communication server program and the pseudo-programmer (here the stand-ins the EcbClientDLL stand-in comes with) and
# the installed version.
lang=${ECT_INSTALLER_LANGUAGE:-1033}
csharp -e '
var s = @"HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings";
Microsoft.Win32.Registry.SetValue(s, "Path", "'"$install"'");
Microsoft.Win32.Registry.SetValue(s, "Version", System.Reflection.AssemblyName.GetAssemblyName("'"$bin"'/ECTMainMenu.exe").Version.ToString());
if (Microsoft.Win32.Registry.GetValue(s, "Installer Language 1", null) == null) Microsoft.Win32.Registry.SetValue(s, "Installer Language 1", "'"$lang"'");
var c = @"HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommServer";
Microsoft.Win32.Registry.SetValue(c, "Class", "ECServer");
Microsoft.Win32.Registry.SetValue(c, "WinName", "ECServer TCP/IP");
Microsoft.Win32.Registry.SetValue(c, "FileName", "'"$bin"'/ecucommserver");
Microsoft.Win32.Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommProg", "FileName", "'"$bin"'/ecucommprog");
' || exit 1

# The data folder is a machine-wide setting of the suite (kept by LandaVik.Folders, moved from the
# settings dialog); one that no longer exists (no USER folder) is set back to the install folder.
csharp -r:"$bin/LandaVik.dll" -e '
if (!System.IO.Directory.Exists(System.IO.Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT(""), "USER"))) LandaVik.Folders.SET_Directory_Data_ECT("'"$install"'");
' || exit 1

# The database service: the programs ask for it at ipc://TELLARODbServiceIPCPort/...
lock=${TMPDIR:-/tmp}/ECTDbService.lock
if ! { [ -f $lock ] && kill -0 "$(cat $lock)" 2>/dev/null; }; then
  (cd "$bin" && mono-service -l:$lock ECTDbService.exe)
  sleep 2
fi

cd "$bin"
if [ -z "${DISPLAY:-}" ]; then
  # Xvfb writes its display number once it answers; the main menu's first window needs it.
  ready=${TMPDIR:-/tmp}/ECTMainMenu.xvfb
  rm -f "$ready"
  Xvfb -screen 0 1280x800x24 -displayfd 3 3>"$ready" >/dev/null 2>&1 &
  xvfb=$!
  for i in $(seq 300); do [ -s "$ready" ] || ! kill -0 $xvfb 2>/dev/null && break; sleep 0.1; done
  export DISPLAY=:$(cat "$ready")
  echo "main menu on Xvfb display $DISPLAY (screenshot: DISPLAY=$DISPLAY import -window root shot.png)"
  mono ECTMainMenu.exe "$@"
  kill $xvfb
else
  exec mono ECTMainMenu.exe "$@"
fi
