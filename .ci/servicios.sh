# Installs and starts what the tests and the example need: Mono, the PostgreSQL stand-in of the
# calendar database, the local test user, a private sshd for SFTP, the stand-in web service
# (nginx + fastcgi-mono-server4) and Xvfb. Sourced by .ci/run and example/ejecutar.sh; run as root.
RAIZ="$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)"
RUN_DIR=/tmp/galrorix-servicios
USUARIO_PRUEBA=galroprueba
CLAVE_PRUEBA='Prueba.2024'
PAQUETES="curl mono-complete xvfb xauth nginx mono-fastcgi-server4 postgresql openssh-server gcc libc6-dev libcrypt-dev"

instalar_paquetes() {
    if ! dpkg -s $PAQUETES >/dev/null 2>&1; then
        export DEBIAN_FRONTEND=noninteractive
        apt-get update -q
        apt-get install -y -q --no-install-recommends $PAQUETES
    fi
    mkdir -p "$RUN_DIR"
}

preparar_bd() (
    cd /
    local version
    version=$(ls /etc/postgresql | sort -n | tail -1)
    pg_ctlcluster "$version" main start 2>/dev/null || true
    until su postgres -c "pg_isready -q"; do sleep 1; done
    su postgres -c "psql -q -v ON_ERROR_STOP=1" <<'SQL'
SELECT 'CREATE ROLE galro LOGIN PASSWORD ''galro''' WHERE NOT EXISTS (SELECT FROM pg_roles WHERE rolname = 'galro')\gexec
SELECT 'CREATE DATABASE administraciononline OWNER galro' WHERE NOT EXISTS (SELECT FROM pg_database WHERE datname = 'administraciononline')\gexec
SQL
    su postgres -c "psql -q -v ON_ERROR_STOP=1 -d administraciononline" < "$RAIZ/stubs/calendario.sql"
    su postgres -c "psql -q -d administraciononline -c 'GRANT USAGE ON SCHEMA dbo TO galro; GRANT SELECT ON ALL TABLES IN SCHEMA dbo TO galro;'"
)

preparar_usuario() {
    id "$USUARIO_PRUEBA" >/dev/null 2>&1 || useradd -m -s /bin/bash "$USUARIO_PRUEBA"
    echo "$USUARIO_PRUEBA:$CLAVE_PRUEBA" | chpasswd
    gcc -shared -fPIC -O2 -o "$RAIZ/stubs/logon/liblogon.so" "$RAIZ/stubs/logon/logon.c" -lcrypt
}

arrancar_sshd() {
    mkdir -p /run/sshd
    [ -f "$RUN_DIR/ssh_host_ed25519_key" ] || ssh-keygen -q -t ed25519 -N '' -f "$RUN_DIR/ssh_host_ed25519_key"
    cat > "$RUN_DIR/sshd_config" <<CFG
ListenAddress 127.0.0.1
Port 2222
HostKey $RUN_DIR/ssh_host_ed25519_key
PidFile $RUN_DIR/sshd.pid
PasswordAuthentication yes
KbdInteractiveAuthentication no
UsePAM yes
AllowUsers $USUARIO_PRUEBA
Subsystem sftp internal-sftp
CFG
    /usr/sbin/sshd -f "$RUN_DIR/sshd_config"
}

arrancar_sitio() {
    local sitio="$RAIZ/stubs/ServicioDatos"
    dotnet build "$sitio/ServicioDatos.vbproj" -v q -nologo
    mkdir -p "$RUN_DIR/nginx"
    cat > "$RUN_DIR/nginx.conf" <<CFG
daemon on;
pid $RUN_DIR/nginx.pid;
error_log $RUN_DIR/nginx/error.log;
events {}
http {
  access_log $RUN_DIR/nginx/access.log;
  client_body_temp_path $RUN_DIR/nginx/body;
  fastcgi_temp_path $RUN_DIR/nginx/fastcgi;
  proxy_temp_path $RUN_DIR/nginx/proxy;
  uwsgi_temp_path $RUN_DIR/nginx/uwsgi;
  scgi_temp_path $RUN_DIR/nginx/scgi;
  server {
    listen 127.0.0.1:8088;
    root $sitio;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:9088;
    }
  }
}
CFG
    (cd "$sitio" && exec fastcgi-mono-server4 /applications=/:"$sitio"/ /socket=tcp:127.0.0.1:9088 \
        > "$RUN_DIR/fastcgi.log" 2>&1) &
    echo $! > "$RUN_DIR/fastcgi.pid"
    nginx -c "$RUN_DIR/nginx.conf"
    # The first request starts the application; wait until the site answers.
    for _ in $(seq 60); do
        curl -s -o /dev/null -X POST http://127.0.0.1:8088/Querys/MyReader && return 0
        sleep 1
    done
    echo "the stand-in site did not start" >&2; return 1
}

arrancar_xvfb() {
    Xvfb :99 -screen 0 1280x1024x24 -nolisten tcp > "$RUN_DIR/xvfb.log" 2>&1 &
    echo $! > "$RUN_DIR/xvfb.pid"
    export DISPLAY=:99
    for _ in $(seq 20); do [ -e /tmp/.X11-unix/X99 ] && return 0; sleep 0.5; done
}

parar_servicios() {
    local f
    for f in nginx sshd fastcgi xvfb; do
        [ -f "$RUN_DIR/$f.pid" ] && kill "$(cat "$RUN_DIR/$f.pid")" 2>/dev/null || true
        rm -f "$RUN_DIR/$f.pid"
    done
}
