# Settings the program and its tests run with here; source it from the repository root with
# bash: ". stubs/env.sh". Mono reads the code's backslash paths, the stand-ins of stubs/ come
# first on the PATH, the build and test tools the program starts are the ones the build restored,
# and a generated solution finds the program's runtime libraries in the program's folder.
root=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
packages=${NUGET_PACKAGES:-$HOME/.nuget/packages}
export MONO_IOMAP=all
export PATH="$root/stubs:$PATH"
export NUGET="$packages/nuget.commandline/6.12.5/tools/NuGet.exe"
export NUNITCONSOLE="$packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe"
export MSBUILD=/usr/lib/mono/xbuild/14.0/bin/xbuild.exe
export RENRORIA_LIBRARY_PATH="$root/src/FenleLia/bin/Debug/net48"
