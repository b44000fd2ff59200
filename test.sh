#!/bin/bash
# The project's test command: builds everything, starts the CRM service stand-in, runs all
# tests under Mono (the add-in's forms under Xvfb), then stops the service stand-in.
cd "$(dirname "$0")" || exit 1
dotnet build Crm.slnx -nologo -v q || exit 1
stubs/crm_server/start || { stubs/crm_server/stop; exit 1; }
# -noreset: the library's tests draw images, and System.Drawing connects to the display and
# leaves again; a reset of Xvfb then would refuse the add-in's forms that connect meanwhile.
MONO_IOMAP=all xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" dotnet test Crm.slnx --no-build
status=$?
stubs/crm_server/stop
exit $status
