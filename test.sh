#!/usr/bin/env bash
# Builds the three programs and runs all their tests; exits non-zero when anything fails.
set -euo pipefail
cd "$(dirname "$0")"

# The two WinForms programs' tests run under Mono with xunit's console runner.
xunit_console="$(dotnet nuget locals global-packages -l | sed 's/^[^:]*: //')xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"

# --- Life 1 (VB) ---
dotnet build tests/Life1.Tests/Life1.Tests.vbproj
timeout 900 xvfb-run -a mono "$xunit_console" tests/Life1.Tests/bin/Debug/net48/Life1.Tests.dll -parallel none -noshadow

# --- Life menu (C#) ---
dotnet build tests/LifeMenu.Tests/LifeMenu.Tests.csproj
xvfb-run -a mono "$xunit_console" tests/LifeMenu.Tests/bin/Debug/net48/LifeMenu.Tests.dll

# --- Landenex ---
# The game runs under Xvfb with a silent sound device; the tests press keys with xdotool.
dotnet build tests/Landenex.Tests/Landenex.Tests.csproj
ALSOFT_DRIVERS=null timeout 1500 xvfb-run -a -s "-screen 0 1280x720x24" dotnet test tests/Landenex.Tests/Landenex.Tests.csproj --no-build
