#!/bin/bash
# The project's test command: builds everything, starts the CRM service stand-in, runs all
# tests under Mono (the add-in's forms under Xvfb), then stops the service stand-in.
cd "$(dirname "$0")" || exit 1
dotnet build Crm.slnx -nologo -v q || exit 1
stubs/crm_server/start || { stubs/crm_server/stop; exit 1; }
MONO_IOMAP=all xvfb-run -a dotnet test Crm.slnx --no-build
status=$?
stubs/crm_server/stop
exit $status
