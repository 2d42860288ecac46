#include <stdint.h>
struct Engine { uint16_t rpm; int8_t temp; uint32_t flags : 3; uint32_t mode : 5; };
struct Engine engine;
uint16_t table[3];
static float gain = 1.5f;
const char ecu_id[] = "ECU-1.0";
int main(void) { static int counter; counter++; return engine.rpm + table[0] + (int)gain + counter + ecu_id[0]; }
