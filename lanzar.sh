#!/usr/bin/env bash
# Starts the launcher as a user would: a copy under the file name given, in a folder of its own (ejecucion/lanzador),
# started from that folder with MONO_IOMAP=all. Its downloads go through http_proxy to the download server stand-in, which
# holds the installer stand-in under every product's name and answers https with a certificate that only this run trusts.
# Given a product, the installer stand-in also lies beside the launcher under that name, so that it is installed from
# there. Without a display it runs under xvfb-run.
# Uso: ./lanzar.sh NOMBRE.exe [PRODUCTO]     (./lanzar.sh ContaSOL_Setup.exe CONTASOL, or ./lanzar.sh ContaSOL_Setup.exe)
set -eu
cd "$(dirname "$0")"
nombre=$1
for proyecto in src stubs/Instalador stubs/ServidorDescargas; do dotnet build -v q --nologo "$proyecto" >/dev/null; done
instalador=stubs/Instalador/bin/Debug/net48/Instalador.exe

rm -rf ejecucion && mkdir -p ejecucion/lanzador ejecucion/servidor
cp src/bin/Debug/net48/* ejecucion/lanzador/
mv ejecucion/lanzador/LanzadorInstalador.exe "ejecucion/lanzador/$nombre"
mv ejecucion/lanzador/LanzadorInstalador.exe.config "ejecucion/lanzador/$nombre.config"
if [ $# -ge 2 ]; then cp "$instalador" "ejecucion/lanzador/$2.exe"; fi
for producto in CONTASOL ESTIMASOL FACTUSOL GESTORSOL NOMINASOL TICTAC_FICHAJE TPVSOL; do
  cp "$instalador" "ejecucion/servidor/$producto.exe"
done

mono stubs/ServidorDescargas/bin/Debug/net48/ServidorDescargas.exe ejecucion/servidor 8021 ejecucion/downloads.example.crt &
servidor=$!
trap 'kill $servidor' EXIT
until (exec 3<>/dev/tcp/127.0.0.1/8021) 2>/dev/null; do sleep 0.2; done
# The server's certificate is trusted in a Mono user store of this run's own, not in the user's.
export XDG_CONFIG_HOME=$PWD/ejecucion/config
cert-sync --user ejecucion/downloads.example.crt >/dev/null

cd ejecucion/lanzador
pantalla=()
if [ -z "${DISPLAY:-}" ]; then pantalla=(xvfb-run -a); fi
http_proxy=http://127.0.0.1:8021 MONO_IOMAP=all "${pantalla[@]}" mono "$nombre"
