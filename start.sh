#!/usr/bin/env bash
# Starts the Patient Travel Card on the sample clinic (db/sample.sql, reloaded at each start).
# Usage: ./start.sh [patientId caseId visitId [OpenNote yyyy-mm-dd]]   (visitId -4: from the scheduler)
source "$(dirname "$0")/services.sh"
load_db clinic
dotnet build -nologo -v q src/melralinsolutionssummary.vbproj >/dev/null
args=("$@")
if [ ${#args[@]} -eq 0 ]; then
  visit=$(PGPASSWORD=clinic psql -tA -h 127.0.0.1 -U clinic -d clinic -c "select max(visit_id) from visits where patient_id = 1 and case_id = 1")
  args=(1 1 "$visit")
fi
[ -n "$DISPLAY" ] || exec xvfb-run -a -s "-screen 0 1280x1024x24" mono src/bin/Debug/net48/melralinsolutionssummary.exe "${args[@]}"
exec mono src/bin/Debug/net48/melralinsolutionssummary.exe "${args[@]}"
