unsigned short speed;
int main(void) { return speed; }
