# Sourced by test.sh and start.sh inside their network namespace: lays the SQL Server Express
# package stand-in out under both of its names in a folder DOWNLOADS, starts the download server
# stand-in on it as this machine's HTTP proxy, and puts the program's sqlexpr folder (where the
# package extracts setup.exe) on PATH. Needs STUBS, DOWNLOADS and PROGRAM_DIR.
mkdir -p "$DOWNLOADS"
for name in sqlexpr_x64_enu.exe sqlexpr_x86_enu.exe; do
    cp "$STUBS/SqlExpressPackage/bin/Debug/net48/SqlExpressPackage.exe" "$DOWNLOADS/$name"
done
mono "$STUBS/DownloadServer/bin/Debug/net48/DownloadServer.exe" 8431 "$DOWNLOADS" &
export http_proxy=http://127.0.0.1:8431/
export PATH="$PROGRAM_DIR/sqlexpr:$PATH"
