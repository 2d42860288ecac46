/*
 * Stands in for the ECU communication server program (ECServer, window "ECServer TCP/IP", process
 * "ecucommserver") that the suite's programs start before they connect to it (VallaLin's LanciaServer
 * runs the registry's ECUCommServer FileName and waits for that process). Here the communication
 * server is simulated by the EcbClientDLL stand-in and its shared state file, so this program has
 * nothing to serve: it runs, so that the programs find the server running, until it is ended.
 */
#include <unistd.h>

int main(void)
{
    for (;;) pause();
}
