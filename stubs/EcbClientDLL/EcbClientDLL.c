/*
 * Stands in for EcbClientDLL.dll, the vendor's client of the ECU communication server (ECServer),
 * which reaches an ECU through a CAN/K-line interface. Here there is one local communication
 * server (address 127.0.0.1 or localhost, port 55162) with one connected interface and one
 * simulated ECU. The server's state lives in a file shared by every process that loads this
 * library ($TMPDIR or /tmp, EcbClientDLL-server.bin): client ids, the client lock, the interface's
 * permission key, and the ECU memory (32-bit addresses, reads back what was written).
 *
 * Only the exports the suite calls, answering what its callers check: 1 for success and 0 for
 * failure; the last failure code is -2 when the server is not reached (not connected, or another
 * client holds the lock), -1 when the ECU does not answer (no line set, bit rate or line the
 * interface does not have), 0 when the permission key is not valid.
 * The permission key is blank: reading it succeeds and grants no feature.
 * The ECU's static table starts at STATIC_TABLE_START; its entries are whatever was written there.
 * Frames put on the bus come back in the receive queue (the interface's self reception); the ECU
 * itself answers only memory requests. A frame's id is given in Idr0..Idr3, most significant
 * byte first.
 */
#include <stdint.h>
#include <string.h>
#include <strings.h>
#include <stdlib.h>
#include <stdio.h>
#include <fcntl.h>
#include <signal.h>
#include <unistd.h>
#include <sys/file.h>
#include <sys/mman.h>

#define SERVER_PORT 55162
#define STATIC_TABLE_START 0x00010000u
#define HEADER_SIZE 4096
#define MEMORY_SIZE 0x100000000ull
#define RX_QUEUE 256

struct server_state {
    int16_t next_client_id;
    int16_t lock_owner;
    int32_t lock_pid;
    uint8_t permission_key[32];
};

struct can_packet {              /* TipoPacchettoCan_Ext */
    int16_t idr[4];
    uint8_t nbytes;
    int16_t data[8];
};

struct device_var_location {     /* ID11BIT_SHARED_DeviceVarLocation */
    uint32_t mem_addr;
    uint32_t mem_addr_end;
    uint8_t id_device;
    uint8_t value;
};

struct device_short_info {       /* ID11BIT_SHARED_DeviceShortInfoExtended */
    int16_t all_my_channels_are_working;
    uint8_t id_device;
    uint8_t prot_vers;
    int32_t base_can_id;
    int32_t mask_can_id;
};

static int fd = -1;
static uint8_t *mapped;
static struct server_state *server;
static uint8_t *ecu_memory;

static int connected;
static int16_t client_id;
static int last_error;
static int line_set;
static int32_t answer_id;
static struct can_packet rx[RX_QUEUE];
static int rx_head, rx_count;
static char server_list[300];

static int open_server(void)
{
    if (mapped) return 1;
    const char *dir = getenv("TMPDIR");
    char path[512];
    snprintf(path, sizeof path, "%s/EcbClientDLL-server.bin", dir && *dir ? dir : "/tmp");
    fd = open(path, O_RDWR | O_CREAT, 0666);
    if (fd < 0) return 0;
    if (ftruncate(fd, HEADER_SIZE + MEMORY_SIZE) != 0) return 0;
    void *m = mmap(NULL, HEADER_SIZE + MEMORY_SIZE, PROT_READ | PROT_WRITE, MAP_SHARED, fd, 0);
    if (m == MAP_FAILED) return 0;
    mapped = m;
    server = (struct server_state *)mapped;
    ecu_memory = mapped + HEADER_SIZE;
    return 1;
}

static void lock_state(void) { flock(fd, LOCK_EX); }
static void unlock_state(void) { flock(fd, LOCK_UN); }

/* The lock of a client whose process has ended is free again. */
static int is_my_turn_locked(void)
{
    if (server->lock_owner != 0 && server->lock_owner != client_id &&
        kill(server->lock_pid, 0) != 0)
        server->lock_owner = 0;
    return server->lock_owner == 0 || server->lock_owner == client_id;
}

static int fail(int code) { last_error = code; return 0; }

/* Connected, our turn, and a line set: the ECU can be reached. */
static int ecu_reachable(void)
{
    if (!connected) return fail(-2);
    lock_state();
    int turn = is_my_turn_locked();
    unlock_state();
    if (!turn) return fail(-2);
    if (!line_set) return fail(-1);
    return 1;
}

static int valid_bitrate(int kbit)
{
    static const int rates[] = {10, 20, 33, 50, 83, 100, 125, 250, 500, 800, 1000};
    for (unsigned i = 0; i < sizeof rates / sizeof rates[0]; i++)
        if (rates[i] == kbit) return 1;
    return 0;
}

static int valid_data_bitrate(int kbit)
{
    return valid_bitrate(kbit) || kbit == 2000 || kbit == 4000 || kbit == 5000 || kbit == 8000;
}

static void queue_frames(uint32_t id, const uint8_t *buffer, int length)
{
    for (int start = 0; start < length; start += 8) {
        struct can_packet *p = &rx[(rx_head + rx_count) % RX_QUEUE];
        if (rx_count == RX_QUEUE) rx_head = (rx_head + 1) % RX_QUEUE; else rx_count++;
        memset(p, 0, sizeof *p);
        for (int i = 0; i < 4; i++) p->idr[i] = (id >> (24 - 8 * i)) & 0xFF;
        p->nbytes = (uint8_t)(length - start < 8 ? length - start : 8);
        for (int i = 0; i < p->nbytes; i++) p->data[i] = buffer[start + i];
    }
}

/* Communication server session */

uint8_t ecbObj_openCommunication(const char *ip_address, uint16_t port)
{
    if (ip_address == NULL || port != SERVER_PORT) return fail(-2);
    if (strncmp(ip_address, "127.", 4) != 0 && strcasecmp(ip_address, "localhost") != 0) return fail(-2);
    if (!open_server()) return fail(-1000);
    connected = 1;
    return 1;
}

uint8_t ecbObj_isConnected(void) { return connected ? 1 : 0; }

uint8_t ecbObj_closeCommunication(void)
{
    if (!connected) return fail(-2);
    lock_state();
    if (server->lock_owner == client_id) server->lock_owner = 0;
    unlock_state();
    connected = 0;
    client_id = 0;
    line_set = 0;
    return 1;
}

uint8_t ecbObj_GetID(const char *client_name, int16_t *id)
{
    (void)client_name;
    if (!connected) return fail(-2);
    lock_state();
    if (server->next_client_id <= 0) server->next_client_id = 1;
    client_id = server->next_client_id++;
    unlock_state();
    *id = client_id;
    return 1;
}

uint8_t ecbObj_SetLock(void)
{
    if (!connected) return fail(-2);
    lock_state();
    int turn = is_my_turn_locked();
    if (turn) { server->lock_owner = client_id; server->lock_pid = getpid(); }
    unlock_state();
    return turn ? 1 : fail(-2);
}

uint8_t ecbObj_SetUnlock(void)
{
    if (!connected) return fail(-2);
    lock_state();
    if (server->lock_owner == client_id) server->lock_owner = 0;
    unlock_state();
    return 1;
}

uint8_t ecbObj_IsMyTurn(void)
{
    if (!connected) return fail(-2);
    lock_state();
    int turn = is_my_turn_locked();
    unlock_state();
    return turn ? 1 : 0;
}

const char *ecbObj_listaServerRemotiAttivi(int32_t *num_servers)
{
    char host[256] = "localhost";
    gethostname(host, sizeof host - 1);
    snprintf(server_list, sizeof server_list, "%s,127.0.0.1", host);
    *num_servers = 1;
    return server_list;
}

int32_t ecbObj_getErrorCodeLastOperation(int32_t *sub_code)
{
    *sub_code = 0;
    return last_error;
}

/* Interface */

uint8_t ecbObj_interfaceIsPresent(void) { return connected ? 1 : fail(-2); }

int32_t ecbObj_identificazioneInterfacciaExtWithFlag(int32_t *fw_version, int32_t *serial, int32_t *customer_code,
                                                     uint8_t *status_led, int32_t *temperature, uint8_t flag)
{
    (void)flag;
    if (!connected) return fail(-2);
    *fw_version = 100;
    *serial = 1;
    *customer_code = 0;
    *status_led = 0;
    *temperature = 25;
    return 1;
}

uint8_t ecbObj_readHwPermissionKeyWithFlag(uint8_t *permissions, int32_t size, uint8_t real_read)
{
    (void)real_read;
    if (!connected) return fail(-2);
    lock_state();
    memcpy(permissions, server->permission_key, size < 32 ? size : 32);
    unlock_state();
    return 1;
}

uint8_t ecbObj_setSpacingTransmissionTime(int32_t spacing) { (void)spacing; return connected ? 1 : fail(-2); }

uint8_t ecbObj_clearBufferInterface(void)
{
    rx_head = rx_count = 0;
    return connected ? 1 : fail(-2);
}

/* Line and bit rate: bus 0 CAN, 1 K-line, 4 ISO CAN, 8 ISO CAN FD */

static uint8_t set_line(int32_t answer_base_id, int32_t bitrate, uint8_t bus, uint8_t *bitrate_changed, uint8_t *bus_set)
{
    *bitrate_changed = 0;
    if (bus_set) *bus_set = 0;
    if (!connected) return fail(-2);
    if (bus != 0 && bus != 1 && bus != 4 && bus != 8) return fail(-1);
    if (bus_set) *bus_set = 1;
    if (!valid_bitrate(bitrate)) return fail(-1);
    *bitrate_changed = 1;
    answer_id = answer_base_id;
    line_set = 1;
    return 1;
}

uint8_t ecbObj_setCANInterfaceParameters(int32_t id_can_base, int32_t id_can_mask, int32_t baudrate, uint8_t *baudrate_changed)
{
    (void)id_can_mask;
    return set_line(id_can_base, baudrate, 0, baudrate_changed, NULL);
}

uint8_t ecbObj_setCommIntefaceSettings(int32_t id_can_base, int32_t id_can_mask, int32_t baudrate, uint8_t *baudrate_changed,
                                       uint8_t out_bus, uint8_t *bus_set)
{
    (void)id_can_mask;
    return set_line(id_can_base, baudrate, out_bus, baudrate_changed, bus_set);
}

uint8_t ecbObj_setCommIntefaceSettingsWithExtID(int32_t id_can_base, int32_t id_can_mask, int32_t baudrate, uint8_t *baudrate_changed,
                                                uint8_t out_bus, uint8_t *bus_set, uint8_t extended_id, int32_t ext_id_18_msb)
{
    (void)id_can_mask;
    if (extended_id) id_can_base = (ext_id_18_msb << 11) | (id_can_base & 0x7FF);
    return set_line(id_can_base, baudrate, out_bus, baudrate_changed, bus_set);
}

uint8_t ecbObj_CANInitialize(int32_t arbitration_bitrate, int32_t data_bitrate, uint8_t enable_fd)
{
    (void)enable_fd;
    if (!connected) return fail(-2);
    if (!valid_bitrate(arbitration_bitrate) || !valid_data_bitrate(data_bitrate)) return fail(-1);
    line_set = 1;
    return 1;
}

uint8_t ecbObj_CANFilter(int32_t id_can, int32_t id_mask, uint8_t extended_id)
{
    (void)id_mask; (void)extended_id;
    if (!connected) return fail(-2);
    answer_id = id_can;
    return 1;
}

uint8_t ecbObj_enableWrenCAN(void) { return ecu_reachable(); }
uint8_t ecbObj_disableWrenCAN(void) { return ecu_reachable(); }

/* ECU memory */

uint8_t ecbObj_getStaticTableStartAddress(uint8_t id_device, int16_t cp_version, uint32_t *start_address, int32_t real_read)
{
    (void)id_device; (void)cp_version; (void)real_read;
    if (!ecu_reachable()) return 0;
    *start_address = STATIC_TABLE_START;
    return 1;
}

static uint8_t read_memory(uint32_t address, int length, uint8_t *data)
{
    if (length <= 0 || address + (uint64_t)length > MEMORY_SIZE) return fail(-1);
    if (!ecu_reachable()) return 0;
    lock_state();
    memcpy(data, ecu_memory + address, length);
    unlock_state();
    return 1;
}

static uint8_t write_memory(uint32_t address, int length, const uint8_t *data)
{
    if (length <= 0 || address + (uint64_t)length > MEMORY_SIZE) return fail(-1);
    if (!ecu_reachable()) return 0;
    lock_state();
    memcpy(ecu_memory + address, data, length);
    unlock_state();
    return 1;
}

uint8_t ecbObj_Get1_8BytesArrayFromRealAddress(uint8_t id_device, uint32_t address, int16_t n_bytes, int16_t cp_version,
                                               int32_t flag, uint8_t *data)
{
    (void)id_device; (void)cp_version; (void)flag;
    return read_memory(address, n_bytes, data);
}

uint8_t ecbObj_Set1_8BytesArrayToRealAddress(uint8_t id_device, uint32_t address, const uint8_t *data, uint8_t n_bytes,
                                             int16_t cp_version)
{
    (void)id_device; (void)cp_version;
    return write_memory(address, n_bytes, data);
}

uint8_t ecbObj_letturaBloccoMemoriaECU(uint8_t id_device, uint32_t address, int32_t length, int32_t standard_block,
                                       uint8_t *buffer)
{
    (void)id_device; (void)standard_block;
    return read_memory(address, length, buffer);
}

/* One consistent read of every byte the active windows show. */
uint8_t ecbObj_letturaDatiConsistentiFinestreAttiveWithMaskCan(struct device_var_location *locations, int32_t *count,
                                                                struct device_short_info *infos, int32_t info_count)
{
    if (!ecu_reachable()) return 0;
    lock_state();
    for (int i = 0; i < *count; i++) locations[i].value = ecu_memory[locations[i].mem_addr];
    unlock_state();
    for (int i = 0; i < info_count; i++) infos[i].all_my_channels_are_working = 1;
    return 1;
}

/* CAN frames */

uint8_t ecbObj_writeBufferToCAN(int32_t id_can, uint8_t extended_id, const uint8_t *buffer, int32_t length, int32_t flags)
{
    (void)extended_id; (void)flags;
    if (!ecu_reachable()) return 0;
    queue_frames((uint32_t)id_can, buffer, length);
    return 1;
}

uint8_t ecbObj_scritturaPacchettoCan(uint8_t id_device, uint8_t command_length, int32_t length, const uint8_t *buffer)
{
    (void)id_device; (void)command_length;
    if (!ecu_reachable()) return 0;
    queue_frames((uint32_t)answer_id, buffer, length);
    return 1;
}

uint8_t ecbObj_sendCanPkts(uint8_t id_device, int32_t size, const uint8_t *buffer, uint8_t flags)
{
    (void)id_device; (void)flags;
    if (!ecu_reachable()) return 0;
    queue_frames((uint32_t)answer_id, buffer, size);
    return 1;
}

uint8_t ecbObj_readCanPkt(struct can_packet *packet)
{
    if (!connected) return fail(-2);
    if (rx_count == 0) return 0;
    *packet = rx[rx_head];
    rx_head = (rx_head + 1) % RX_QUEUE;
    rx_count--;
    return 1;
}
