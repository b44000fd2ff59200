#!/bin/bash
# The project's test command: builds everything, starts the CRM service stand-in, runs the
# library's tests, then the add-in's alone under Xvfb (its forms need a display), all under
# Mono, then stops the service stand-in. A test that runs past 3 minutes is ended and named.
cd "$(dirname "$0")" || exit 1
dotnet build Crm.slnx -nologo -v q || exit 1
stubs/crm_server/start || { stubs/crm_server/stop; exit 1; }
export MONO_IOMAP=all
options="--no-build --blame-hang-timeout 180s --blame-hang-dump-type none"
dotnet test CrmIxlavelDataAccess/tests $options
status=$?
# -noreset: a display connection that the drawing code opens and closes can't reset the server
# while the add-in's forms connect.
xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" dotnet test ZALRAFEN/tests $options || status=1
stubs/crm_server/stop
exit $status
