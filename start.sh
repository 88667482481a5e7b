#!/bin/bash
# Starts TorneRa as an installation has it: builds the program (021), the launcher (002) and the stand-in of the
# college's web services, lays out the installation folder, starts the stand-in and runs the launcher under Mono
# (on Xvfb unless a DISPLAY is set). The installation is left in $ARTIFACTS/run:
#   run/Prueba.exe, run/TorneRa.config (AppFolderName)   the launcher and its configuration (..\Tornera.config for the program)
#   run/TorneRa/                                         the program, its App.config, resources and version files
#   run/Datos/mdb/TorneRa.mdb                            the local database ("DDBB Local Path"), made from schema/TorneRa.sql
#   run/Servidor/                                        the stand-in's server database and the notices it received
set -euo pipefail
ROOT="$(cd "$(dirname "$0")" && pwd)"
ARTIFACTS="${ARTIFACTS:-$ROOT/artifacts}"
RUN="$ARTIFACTS/run"
PORT=18021

for p in 021_SolteVanTorneRaAplicacion4/src/SolteVanTorneRaAplicacion4.vbproj 002_Prueba/src/Prueba.vbproj stubs/TorneRaWebStandIn/TorneRaWebStandIn.vbproj; do
    dotnet build "$ROOT/$p" --artifacts-path "$ARTIFACTS" -nologo -v q
done

mkdir -p "$RUN/TorneRa" "$RUN/Servidor" "$RUN/Datos/Documentos"   # the documents folder: RemoteDocStructPath
cp -r "$ARTIFACTS/bin/SolteVanTorneRaAplicacion4/debug/." "$RUN/TorneRa/"
cp "$ARTIFACTS/bin/Prueba/debug/Prueba.exe" "$RUN/"
printf '<TorneRa><Config><AppFolderName>TorneRa</AppFolderName></Config></TorneRa>\n' > "$RUN/TorneRa.config"
STANDIN="$ARTIFACTS/bin/TorneRaWebStandIn/debug/TorneRaWebStandIn.exe"
if [ ! -f "$RUN/Datos/mdb/TorneRa.mdb" ]; then
    mono "$STANDIN" crear-base "$RUN/Datos/mdb/TorneRa.mdb" "$ROOT/schema/TorneRa.sql" jet
fi

# A first run registers the owner by member number, which the college's server must know: one member is seeded
# on a new server database (member 1234, NIF 00000000T); type 1234 at the owner prompt. A second member (5678, NIF
# 11111111H) is there for Administración > Alta de autorizado.
# The installation is then signed with the member's certificate: a test one (issued by a test authority whose name
# holds the college's authority of TIPOS_Entidades_Certificadoras) goes with its private key into Mono's CurrentUser
# My store, and the server's Certificados row gives its serial number, which the certificate selection looks for.
if [ ! -f "$RUN/Servidor/Servidor.mdf" ]; then
    mono "$STANDIN" crear-base "$RUN/Servidor/Servidor.mdf" "$ROOT/schema/Servidor.sql" sqlserver
    CERT="$RUN/Servidor/Certificado"
    mkdir -p "$CERT"
    openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -keyout "$CERT/ca.key" -out "$CERT/ca.crt" \
        -subj "/O=COLEXIO ARQUITECTOS GALICIA/CN=COLEXIO ARQUITECTOS GALICIA-CA" 2>/dev/null
    # For a few keys Mono's store does not find the private key that certmgr imported: such a key is made again,
    # tried first in a store of its own.
    for INTENTO in 1 2 3 4 5 6; do
        SERIE="1$(openssl rand -hex 8 | cut -c1-15 | tr a-f A-F)"
        openssl req -newkey rsa:2048 -nodes -keyout "$CERT/colegiado.key" -out "$CERT/colegiado.csr" \
            -subj "/serialNumber=00000000T/CN=ARQUITECTA DE PRUEBA - NIF 00000000T" 2>/dev/null
        openssl x509 -req -in "$CERT/colegiado.csr" -CA "$CERT/ca.crt" -CAkey "$CERT/ca.key" -set_serial "0x$SERIE" -days 730 \
            -out "$CERT/colegiado.crt" 2>/dev/null
        openssl x509 -in "$CERT/colegiado.crt" -outform DER -out "$CERT/colegiado.cer"
        openssl pkcs12 -export -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1 -inkey "$CERT/colegiado.key" \
            -in "$CERT/colegiado.crt" -out "$CERT/colegiado.pfx" -passout pass:prueba
        rm -rf "$CERT/prueba"
        HOME="$CERT/prueba" certmgr -add -c My "$CERT/colegiado.cer" > /dev/null
        HOME="$CERT/prueba" certmgr -importKey -c -p prueba My "$CERT/colegiado.pfx" > /dev/null
        HOME="$CERT/prueba" csharp -e 'var s = new System.Security.Cryptography.X509Certificates.X509Store("My", System.Security.Cryptography.X509Certificates.StoreLocation.CurrentUser); s.Open(0); foreach (var c in s.Certificates) print(c.HasPrivateKey);' | grep -q True && break
    done
    certmgr -add -c My "$CERT/colegiado.cer" > /dev/null
    certmgr -importKey -c -p prueba My "$CERT/colegiado.pfx" > /dev/null
    DESDE="$(date -d "$(openssl x509 -in "$CERT/colegiado.crt" -noout -startdate | cut -d= -f2)" "+%Y-%m-%d %H:%M:%S")"
    HASTA="$(date -d "$(openssl x509 -in "$CERT/colegiado.crt" -noout -enddate | cut -d= -f2)" "+%Y-%m-%d %H:%M:%S")"
    cat > "$RUN/Servidor/Semilla.sql" <<SQL
INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (8, 1, '00000000T');
INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2, EsArquitecto) VALUES (8, 'Arquitecta', 'De', 'Prueba', 1);
INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (1234, 8, 1);
INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (9, 1, '11111111H');
INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2, EsArquitecto) VALUES (9, 'Arquitecto', 'Autorizado', 'Segundo', 1);
INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (5678, 9, 1);
INSERT INTO Certificados (Id_Certificado, Id_Entidad, NombreContenedor, Numero_Serie, Id_Autoridad_Certificacion, Fecha_Inicio_Validez, Fecha_Fin_Validez, Id_Tipo_Uso_Certificado) VALUES (1, 8, '', '$SERIE', 1, '$DESDE', '$HASTA', 1);
-- The college's delegations (their stores) and payment channels, which the first synchronisation brings into TorneRa's cache.
INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion, Ultima_Modificacion_Fecha) VALUES (1, 'CO', '2024-01-01');
INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion, Ultima_Modificacion_Fecha) VALUES (2, 'FE', '2024-01-01');
INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion, Ultima_Modificacion_Fecha) VALUES (3, 'LU', '2024-01-01');
INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion, Ultima_Modificacion_Fecha) VALUES (4, 'OU', '2024-01-01');
INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion, Ultima_Modificacion_Fecha) VALUES (5, 'VI', '2024-01-01');
INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion, Ultima_Modificacion_Fecha) VALUES (6, 'PO', '2024-01-01');
INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion, Ultima_Modificacion_Fecha) VALUES (7, 'SA', '2024-01-01');
-- Counter 3 gives the ids of new entities and case files: it starts above the entities seeded here (delegations 1-7, the
-- college 1 among them, as TorneRa's local file has it; the members 8-9).
UPDATE Secuencias SET Cuenta_Actual = 9 WHERE Id_Secuencia = 3;
INSERT INTO TIPOS_Canales_Operaciones (Id_Canal, Fecha_Inicial, Ultima_Modificacion_Fecha) VALUES (1, '2000-01-01', '2024-01-01');
INSERT INTO TIPOS_Canales_Operaciones (Id_Canal, Fecha_Inicial, Ultima_Modificacion_Fecha) VALUES (2, '2000-01-01', '2024-01-01');
INSERT INTO TIPOS_Canales_Operaciones_Idiomas (Id_Canal, Id_Idioma, Nombre, Descripcion, Ultima_Modificacion_Fecha) VALUES (1, 1, 'Domiciliación', 'Domiciliación', '2024-01-01');
INSERT INTO TIPOS_Canales_Operaciones_Idiomas (Id_Canal, Id_Idioma, Nombre, Descripcion, Ultima_Modificacion_Fecha) VALUES (1, 2, 'Domiciliación', 'Domiciliación', '2024-01-01');
INSERT INTO TIPOS_Canales_Operaciones_Idiomas (Id_Canal, Id_Idioma, Nombre, Descripcion, Ultima_Modificacion_Fecha) VALUES (2, 1, 'Transferencia', 'Transferencia', '2024-01-01');
INSERT INTO TIPOS_Canales_Operaciones_Idiomas (Id_Canal, Id_Idioma, Nombre, Descripcion, Ultima_Modificacion_Fecha) VALUES (2, 2, 'Transferencia', 'Transferencia', '2024-01-01');
INSERT INTO Tipos_Ultimas_Modificaciones (Id_Nombre_Tabla, Ultima_Modificacion) VALUES ('DATOS_ENTIDADES_Colegios_Delegaciones', '2024-01-01');
INSERT INTO Tipos_Ultimas_Modificaciones (Id_Nombre_Tabla, Ultima_Modificacion) VALUES ('TIPOS_Canales_Operaciones', '2024-01-01');
INSERT INTO Tipos_Ultimas_Modificaciones (Id_Nombre_Tabla, Ultima_Modificacion) VALUES ('TIPOS_Canales_Operaciones_Idiomas', '2024-01-01');
-- The fee concept type of TorneRa's economic concepts (schema/TorneRa.sql), which the fees that the sync brings name.
INSERT INTO Tipos_Conceptos_Economicos (Id_Tipo_Concepto, Descripcion, Identificador, Id_Delegacion, PorcentajeIva) VALUES (5, 'Minuta de honorarios', 5, 1, 21);
SQL
    mono "$STANDIN" crear-base "$RUN/Servidor/Servidor.mdf" "$RUN/Servidor/Semilla.sql" sqlserver
fi
# The certificate token (its stand-in stubs/CryptoWrapper: a store of its own) is empty on a new machine. TOKEN=1 puts the
# member's certificate with its key on it, as the stand-in's ImportPFX does (Renovar certificado's import).
if [ -n "${TOKEN:-}" ]; then
    csharp -r:"$RUN/TorneRa/CryptoWrapper.dll" -e "new CryptoWrapper.Authentication().ImportPFX(0, \"$RUN/Servidor/Certificado/colegiado.pfx\", \"prueba\", \"\", \"\");" > /dev/null
fi

MONO_IOMAP=all mono "$STANDIN" servir "http://localhost:$PORT/" "$ROOT/stubs/TorneRaWebStandIn/www" "$RUN/Servidor/Servidor.mdf" "$ROOT/schema/Servidor.sql" \
    > "$RUN/Servidor/TorneRaWebStandIn.log" 2>&1 &
STANDIN_PID=$!
trap 'kill $STANDIN_PID 2>/dev/null || true' EXIT
sleep 2

# The launcher starts the program through cmd.exe (stubs/cmd) and returns; the session lasts while the program runs, or its
# updater (ObtenerFicherosUltimaVersion.exe, started from its folder, which starts it again) (the pattern is anchored at
# mono, so it does not find this script's own command line).
LAUNCH="mono Prueba.exe; sleep 2; while pgrep -f '^(/usr/bin/)?mono(-sgen)? ($RUN/TorneRa/SolteVan.TorneRa.Aplicacion4|ObtenerFicherosUltimaVersion).exe' > /dev/null; do sleep 1; done"
cd "$RUN"
# The regional settings TorneRa requires (Spanish: decimal comma).
export PATH="$ROOT/stubs/cmd:$ROOT/stubs/opener:$PATH" MONO_IOMAP=all LANG=es_ES.UTF-8 LC_ALL=es_ES.UTF-8
if [ -n "${DISPLAY:-}" ]; then
    bash -c "$LAUNCH"
else
    xvfb-run -a bash -c "$LAUNCH"
fi
