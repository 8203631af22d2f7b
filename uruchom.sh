#!/bin/bash
# Uruchamia program z zastępnikami ze stubs/: serwer SQL na 127.0.0.1 z kopią roboczą danych firmy
# (nigdy z pliku w repozytorium), potem program pod Mono (pod xvfb-run, gdy nie ma ekranu).
set -e
cd "$(dirname "$0")"
dotnet build JKImportVATFalcon.sln -v q -nologo > /dev/null
PORT=${PORT:-14330}
export JK_DANE=${JK_DANE:-$HOME/.jk_import_vat/firma.xml}
[ -f "$JK_DANE" ] || { mkdir -p "$(dirname "$JK_DANE")"; cp stubs/dane/firma.xml "$JK_DANE"; }

# Pierwsze uruchomienie: ustawienia (rejestr Mono) wskazują zastępnik; potem zmienia się je w Opcjach.
REJESTR=$HOME/.mono/registry/CurrentUser/software/jk
if [ ! -f "$REJESTR/values.xml" ]; then
    mkdir -p "$REJESTR/jkimportvatfalcon"
    cat > "$REJESTR/values.xml" <<XML
<values><value name="Serwer" type="string">127.0.0.1,$PORT</value><value name="Baza" type="string">CDN_Firma_Demo</value>
<value name="Użytkownik" type="string">sa</value><value name="Hasło" type="string">demo</value>
<value name="Operator Optima" type="string">ADMIN</value><value name="Hasło operatora Optima" type="string"></value></values>
XML
    cat > "$REJESTR/jkimportvatfalcon/values.xml" <<XML
<values><value name="Kod atrybutu NR_ZAMOWIENIA" type="string">NR_ZAMOWIENIA</value>
<value name="Kod atrybutu Formy płatności" type="string">FORMA_PLATNOSCI</value></values>
XML
fi

mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe $PORT &
SERWER=$!
trap 'kill $SERWER' EXIT
sleep 1
export LANG=pl_PL.UTF-8
if [ -z "$DISPLAY" ]; then
    xvfb-run -a -s "-screen 0 1024x768x24" mono src/bin/Debug/net48/JKImportVATFalcon.exe
else
    mono src/bin/Debug/net48/JKImportVATFalcon.exe
fi
