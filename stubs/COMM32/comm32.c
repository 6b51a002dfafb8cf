/*
 * Stand-in for COMM32.dll, the link to the shock-absorber test machine's acquisition board.
 * It simulates the machine from what the program sends: a crank moves the damper up and down at
 * a speed that follows the motor PWM, the load cell reads the damper and spring force, and the
 * thermocouple warms with the work done. Built as libCOMM32.so, which Mono loads for the
 * program's Declare ... Lib "COMM32.dll".
 *
 * Channels: 0 position pot (10-bit raw), 1 load cell (16-bit raw around LC_ZERO), 2 temperature
 * (degrees). The simulation advances in 1 ms steps to the real time of each call.
 */
#include <math.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>

#define FIFO_MAX 30000
#define ID_LINE "SHK-V2.1 COMM32 stand-in"
#define LC_ZERO 32600.0      /* load cell raw reading at no load */
#define LC_COUNTS_PER_KG 100.0
#define POT_MID 512.0        /* pot raw reading at mid stroke */
#define POT_AMPLITUDE 200.0  /* crank radius in pot counts */
#define MM_PER_COUNT 0.1     /* crank radius 20 mm */
#define MAX_RPM 300.0        /* crank speed at PWM 1023 */
#define AMBIENT 20.0

typedef struct { float v[3]; } sample_t;

static int connected, running, recording;
static double now_ms;              /* simulated time, ms */
static double angle, rpm;          /* crank angle (rad) and speed */
static double temperature = AMBIENT;
static int pwm, tc_offset;
static float scale[3] = {1, 1, 1}, offset[3];
static sample_t live;
static sample_t fifo[FIFO_MAX];
static int fifo_head, fifo_count;
static char msgs[8][64];
static int msg_count;
static double next_id_ms;
static unsigned char frame[4];
static int frame_len;
static unsigned rnd = 12345;

static double clock_ms(void) {
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return t.tv_sec * 1000.0 + t.tv_nsec / 1e6;
}

static void queue_msg(const char *s) {
    if (msg_count < 8) {
        strncpy(msgs[msg_count], s, 63);
        msg_count++;
    }
}

static double noise(double amplitude) {
    rnd = rnd * 1103515245u + 12345u;
    return ((rnd >> 16) / 65535.0 - 0.5) * 2 * amplitude;
}

/* One millisecond of the machine. */
static void step(void) {
    double dt = 0.001;
    double target = pwm / 1023.0 * MAX_RPM;
    rpm += (target - rpm) * dt / 0.5;            /* the drive follows with a 0.5 s lag */
    angle += rpm / 60.0 * 2 * M_PI * dt;
    if (angle > 2 * M_PI) angle -= 2 * M_PI;

    double x_counts = POT_AMPLITUDE * cos(angle);
    double x_mm = x_counts * MM_PER_COUNT;
    /* Speed as the program reads it: positive while the position falls (rebound). */
    double v = POT_AMPLITUDE * MM_PER_COUNT * sin(angle) * rpm / 60.0 * 2 * M_PI;
    double damper = v > 0 ? 0.40 * v / (1 + v / 600.0) : 0.20 * v / (1 - v / 600.0);
    double spring = -(5.0 + 0.5 * (x_mm + 20.0));  /* preload plus 0.5 kg/mm */
    double force = damper + spring;

    temperature += (fabs(damper * v) * 4e-6 - (temperature - AMBIENT) * 0.002) * dt;

    live.v[0] = (float)floor(POT_MID + x_counts + noise(0.2) + 0.5);
    live.v[1] = (float)floor(LC_ZERO + force * LC_COUNTS_PER_KG + noise(20) + 0.5);
    live.v[2] = (float)(temperature + tc_offset);

    if (recording || running) {
        int tail = (fifo_head + fifo_count) % FIFO_MAX;
        fifo[tail] = live;
        if (fifo_count < FIFO_MAX) fifo_count++;
        else fifo_head = (fifo_head + 1) % FIFO_MAX;
    }
    if (connected && now_ms >= next_id_ms) {
        queue_msg(ID_LINE);
        next_id_ms = now_ms + 1000;
    }
}

static void advance(void) {
    double t = clock_ms();
    if (t - now_ms > 60000) now_ms = t - 60000;  /* after a long pause, simulate the last minute */
    while (now_ms < t) {
        now_ms += 1;
        step();
    }
}

short COMM_Open_Connection(short port) {
    advance();
    connected = port >= 0;
    msg_count = 0;
    if (connected) {
        queue_msg(ID_LINE);
        next_id_ms = now_ms + 1000;
    }
    return (short)connected;
}

void COMM_Close_Connection(void) {
    connected = running = recording = 0;
}

short COMM_Is_Connected(void) { return (short)connected; }

short COMM_Get_Text_Msg(char *msg) {
    advance();
    if (msg_count == 0) return 0;
    strcpy(msg, msgs[0]);
    memmove(msgs[0], msgs[1], sizeof(msgs[0]) * (size_t)(msg_count - 1));
    msg_count--;
    return 1;
}

void COMM_Start_Record(void) { advance(); recording = 1; }
void COMM_Stop_Record(void) { advance(); recording = 0; }

short COMM_Get_FIFO_Size(void) {
    advance();
    return (short)fifo_count;
}

void COMM_Set_Scales(short ch, float new_scale, float new_offset) {
    if (ch < 0 || ch > 2) return;
    scale[ch] = new_scale;
    offset[ch] = new_offset;
}

/* The oldest sample's channel, or the live reading when the FIFO is empty; next drops it. */
float COMM_Get_CH_Value(short ch, int next) {
    if (ch < 0 || ch > 2) return 0;
    float raw = fifo_count ? fifo[fifo_head].v[ch] : live.v[ch];
    if (next && fifo_count) {
        fifo_head = (fifo_head + 1) % FIFO_MAX;
        fifo_count--;
    }
    return (raw - offset[ch]) * scale[ch];
}

int COMM_Get_CH_Raw(short ch) {
    advance();
    return (ch < 0 || ch > 2) ? 0 : (int)live.v[ch];
}

/* cp1252 bytes 0x80-0x9F as the Unicode characters that Chr gives for them. */
static const unsigned short cp1252[32] = {
    0x20AC, 0x81, 0x201A, 0x0192, 0x201E, 0x2026, 0x2020, 0x2021, 0x02C6, 0x2030, 0x0160, 0x2039,
    0x0152, 0x8D, 0x017D, 0x8F, 0x90, 0x2018, 0x2019, 0x201C, 0x201D, 0x2022, 0x2013, 0x2014,
    0x02DC, 0x2122, 0x0161, 0x203A, 0x0153, 0x9D, 0x017E, 0x0178};

/* Strings arrive as UTF-8 of the code page 1252 character; Chr(0) arrives empty. */
static int to_byte(const unsigned char *s) {
    unsigned cp;
    if (s[0] == 0) return 0;
    if (s[0] < 0x80) cp = s[0];
    else if ((s[0] & 0xE0) == 0xC0) cp = ((s[0] & 0x1Fu) << 6) | (s[1] & 0x3Fu);
    else cp = ((s[0] & 0x0Fu) << 12) | ((s[1] & 0x3Fu) << 6) | (s[2] & 0x3Fu);
    if (cp < 256) return (int)cp;
    for (int i = 0; i < 32; i++)
        if (cp1252[i] == cp) return 0x80 + i;
    return -1;
}

static void run_frame(void) {
    if ((frame[0] ^ frame[1] ^ frame[2]) != frame[3]) return;  /* bad check: ignored */
    int value = frame[1] | (frame[2] << 8);
    if (frame[0] == 207) pwm = value > 1023 ? 1023 : value;
    if (frame[0] == 212) tc_offset = (signed char)(value & 0xFF);
}

/* VB passes the string by reference and Mono copies it back by its length in characters, so a
   character of more than one UTF-8 byte is replaced by one ASCII byte before returning. */
void COMM_Output(char *c) {
    advance();
    int b = to_byte((const unsigned char *)c);
    if (c[0] & 0x80) {
        c[0] = '?';
        c[1] = 0;
    }
    if (b < 0) return;
    if (frame_len > 0 || b == 207 || b == 212 || b == 218 || b == 219) {
        frame[frame_len++] = (unsigned char)b;
        if (frame_len == 4) {
            run_frame();
            frame_len = 0;
        }
    } else if (b == 'R') {
        running = 1;
    } else if (b == 'S') {
        running = 0;
    } else if (b == '&') {
        queue_msg(ID_LINE);
    }
}
