#include <stdint.h>
uint16_t rpm;
int8_t coolant;
uint8_t map[4];
const char ecu_id[8] = "ENG-1.0";
int main(void) { return rpm + coolant + map[0] + ecu_id[0]; }
