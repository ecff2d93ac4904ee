#!/usr/bin/env bash
# Builds everything and runs the tests (under Xvfb, with the services they need).
source "$(dirname "$0")/services.sh"
xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test tests/SummaryTests/SummaryTests.vbproj "$@"
