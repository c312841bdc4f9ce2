/*
 * Stand-in for the native MiSslTunnel.dll (Windows) used through MiSslTunnelDllWrapper.vb.
 * Built by .ci/run as libMiSslTunnel.so; CylaRia.exe.config maps MiSslTunnel.dll to it.
 * It reads the [misslLocal] local/remote lines of the ini that MiSslTunnelClass.CreateIniFile
 * writes, walks the certificate enrolment states (the request is approved at once), and once the
 * tunnels are started relays each TCP connection on the local address to the remote one
 * (plain TCP, no TLS). Only the entry points the wrapper's callers use are exported.
 */
#include <netdb.h>
#include <poll.h>
#include <pthread.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/socket.h>
#include <unistd.h>

enum { UNINITIALIZED, CA_NOT_CREATED, CERT_REQUEST_NOT_CREATED, CERT_REQUEST_NOT_SENT,
       AWAITING_CERTIFICATE, READY_TO_GO, TUNNELS_RUNNING };
enum { MST_SUCCESS, MST_BAD_CONFIG, MST_BAD_STATE, MST_NO_CA, MST_SOCK_ERROR };

typedef struct {
    int status;
    char local_host[256], local_port[16], remote_host[256], remote_port[16];
    int listen_fd;
    pthread_t accept_thread;
} tunnel_t;

static int split_endpoint(const char *value, char *host, char *port)
{
    const char *colon = strrchr(value, ':');
    if (colon == NULL || colon == value || colon[1] == '\0') return 0;
    snprintf(host, 256, "%.*s", (int)(colon - value), value);
    snprintf(port, 16, "%s", colon + 1);
    return 1;
}

static int connect_to(const char *host, const char *port)
{
    struct addrinfo hints = {0}, *res;
    int fd;
    hints.ai_family = AF_INET;
    hints.ai_socktype = SOCK_STREAM;
    if (getaddrinfo(host, port, &hints, &res) != 0) return -1;
    fd = socket(res->ai_family, res->ai_socktype, 0);
    if (fd >= 0 && connect(fd, res->ai_addr, res->ai_addrlen) != 0) { close(fd); fd = -1; }
    freeaddrinfo(res);
    return fd;
}

typedef struct { int a, b; } pair_t;

static void *relay(void *arg)
{
    pair_t p = *(pair_t *)arg;
    struct pollfd fds[2] = { { p.a, POLLIN, 0 }, { p.b, POLLIN, 0 } };
    char buf[4096];
    free(arg);
    while (poll(fds, 2, -1) > 0) {
        int i, done = 0;
        for (i = 0; i < 2 && !done; i++) {
            if (fds[i].revents) {
                ssize_t n = recv(fds[i].fd, buf, sizeof buf, 0);
                if (n <= 0 || send(fds[1 - i].fd, buf, n, MSG_NOSIGNAL) != n) done = 1;
            }
        }
        if (done) break;
    }
    close(p.a);
    close(p.b);
    return NULL;
}

static void *accept_loop(void *arg)
{
    tunnel_t *t = arg;
    for (;;) {
        pthread_t th;
        pair_t *p;
        int client = accept(t->listen_fd, NULL, NULL), server;
        if (client < 0) break;
        server = connect_to(t->remote_host, t->remote_port);
        if (server < 0) { close(client); continue; }
        p = malloc(sizeof *p);
        p->a = client;
        p->b = server;
        pthread_create(&th, NULL, relay, p);
        pthread_detach(th);
    }
    return NULL;
}

int _MiSslTunnelCreateInstance(tunnel_t **pInstance, const char *config, const char *password)
{
    char line[512], local[300] = "", remote[300] = "", path[4096], *c;
    int in_local = 0;
    tunnel_t *t;
    FILE *f;
    (void)password;
    /* The caller builds the path Windows-style, with backslashes. */
    snprintf(path, sizeof path, "%s", config);
    for (c = path; *c; c++) if (*c == '\\') *c = '/';
    f = fopen(path, "r");
    if (f == NULL) return MST_BAD_CONFIG;
    while (fgets(line, sizeof line, f)) {
        char key[64], value[300];
        if (line[0] == '[') in_local = strncmp(line, "[misslLocal]", 12) == 0;
        else if (in_local && sscanf(line, " %63[^= ] = %299s", key, value) == 2) {
            if (strcmp(key, "local") == 0) strcpy(local, value);
            if (strcmp(key, "remote") == 0) strcpy(remote, value);
        }
    }
    fclose(f);
    t = calloc(1, sizeof *t);
    if (!split_endpoint(local, t->local_host, t->local_port) ||
        !split_endpoint(remote, t->remote_host, t->remote_port)) { free(t); return MST_BAD_CONFIG; }
    t->status = CERT_REQUEST_NOT_CREATED;
    t->listen_fd = -1;
    *pInstance = t;
    return MST_SUCCESS;
}

int _MiSslTunnelInstQueryStatus(tunnel_t *t) { return t ? t->status : UNINITIALIZED; }

static int step(tunnel_t *t, int from, int to)
{
    if (t->status != from) return MST_BAD_STATE;
    t->status = to;
    return MST_SUCCESS;
}

int _MiSslTunnelInstGenerateCertRequest(tunnel_t *t) { return step(t, CERT_REQUEST_NOT_CREATED, CERT_REQUEST_NOT_SENT); }
int _MiSslTunnelInstSendCertRequest(tunnel_t *t) { return step(t, CERT_REQUEST_NOT_SENT, AWAITING_CERTIFICATE); }
int _MiSslTunnelInstQueryCertificateStatus(tunnel_t *t) { return t->status == AWAITING_CERTIFICATE ? MST_SUCCESS : MST_BAD_STATE; }
int _MiSslTunnelInstRetrieveCertificate(tunnel_t *t) { return step(t, AWAITING_CERTIFICATE, READY_TO_GO); }

int _MiSslTunnelInstStartTunnels(tunnel_t *t)
{
    struct addrinfo hints = {0}, *res;
    int one = 1;
    if (t->status != READY_TO_GO) return MST_BAD_STATE;
    hints.ai_family = AF_INET;
    hints.ai_socktype = SOCK_STREAM;
    if (getaddrinfo(t->local_host, t->local_port, &hints, &res) != 0) return MST_SOCK_ERROR;
    t->listen_fd = socket(res->ai_family, res->ai_socktype, 0);
    setsockopt(t->listen_fd, SOL_SOCKET, SO_REUSEADDR, &one, sizeof one);
    if (bind(t->listen_fd, res->ai_addr, res->ai_addrlen) != 0 || listen(t->listen_fd, 8) != 0) {
        freeaddrinfo(res);
        close(t->listen_fd);
        t->listen_fd = -1;
        return MST_SOCK_ERROR;
    }
    freeaddrinfo(res);
    pthread_create(&t->accept_thread, NULL, accept_loop, t);
    t->status = TUNNELS_RUNNING;
    return MST_SUCCESS;
}

void _MiSslTunnelReleaseInstance(tunnel_t *t)
{
    if (t == NULL) return;
    if (t->listen_fd >= 0) {
        shutdown(t->listen_fd, SHUT_RDWR);
        close(t->listen_fd);
        pthread_join(t->accept_thread, NULL);
    }
    free(t);
}
