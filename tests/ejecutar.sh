#!/bin/bash
# Compila todo, arranca los sustitutos que necesitan las pruebas, ejecuta las pruebas y para los sustitutos.
set -e
cd "$(dirname "$0")/.."
export MONO_IOMAP=all LANG=es_ES.UTF-8
dotnet build tests/Tests.vbproj
dotnet build stubs/SqlServer/SqlServer.vbproj
dotnet build stubs/Smtp/Smtp.vbproj

# Sustituto de SQL Server (stubs/SqlServer) en 127.0.0.1:14330 mientras corren las pruebas.
dotnet stubs/SqlServer/bin/SqlServer.dll 14330 > stubs/SqlServer/bin/SqlServer.log 2>&1 &
SUSTITUTOS="$!"
# Sustituto SMTP (stubs/Smtp) en 127.0.0.1:2525; las pruebas leen los mensajes en tests/bin/correo.
dotnet stubs/Smtp/bin/Smtp.dll 2525 tests/bin/correo > stubs/Smtp/bin/Smtp.log 2>&1 &
SUSTITUTOS="$SUSTITUTOS $!"
trap 'kill $SUSTITUTOS' EXIT
for i in $(seq 100); do grep -q Escuchando stubs/SqlServer/bin/SqlServer.log 2>/dev/null && break; sleep 0.2; done
grep -q Escuchando stubs/SqlServer/bin/SqlServer.log || { cat stubs/SqlServer/bin/SqlServer.log; exit 1; }
for i in $(seq 100); do (echo > /dev/tcp/127.0.0.1/2525) 2>/dev/null && break; sleep 0.2; done
(echo > /dev/tcp/127.0.0.1/2525) 2>/dev/null || { cat stubs/Smtp/bin/Smtp.log; exit 1; }

# Un mensaje (MsgBox) que nadie cierra pararía las pruebas: se cortan a los 20 minutos.
cd tests/bin && timeout 1200 xvfb-run -a mono xunit.console.exe Tests.dll -noappdomain
