#!/usr/bin/env bash
# Builds everything and runs both programs' tests under Xvfb. It loads the databases anew (schema,
# example rows, tests/datos.sql) and starts the SQL Server stand-in when it isn't running.
set -euo pipefail
cd "$(dirname "$0")"
for proyecto in stubs/SqlServerTds/SqlServerTds.csproj \
    IntegracionBelroRel/tests/IntegracionBelroRel.Tests.csproj \
    FacturacionElectronica/tests/FacturacionElectronica.Tests.vbproj; do
  dotnet build -c Release "$proyecto"
done
bash db/iniciar.sh db/ejemplo.sql tests/datos.sql
./ventana.sh --preparar
export MONO_PATH="$PWD/IntegracionBelroRel/src/bin/Release/net48"
paquetes=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
xvfb-run -a mono "$paquetes/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  FacturacionElectronica/tests/bin/Release/net48/FacturacionElectronica.Tests.dll \
  IntegracionBelroRel/tests/bin/Release/net48/IntegracionBelroRel.Tests.dll -parallel none
