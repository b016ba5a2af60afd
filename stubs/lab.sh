#!/bin/bash
# The lab: runs the program, or a command such as the tests, against the stand-in units
# (stubs/KvmUnit, not real units). Run as root. It makes two network namespaces of its own joined by
# a veth pair and never touches this machine's interfaces:
#   kvmlab-pc     kvm-pc0  10.77.0.1/24 and 10.77.0.2/24, route to 10.78.0.0/24, multicast route
#   kvmlab-units  kvm-u0   TX A7 10.77.0.11, RX A7 10.77.0.12, RX A6.2 10.77.0.13, TX A6.2 10.78.0.21
# Usage:
#   stubs/lab.sh              start the program on the PC's side, on the display in DISPLAY
#   stubs/lab.sh CMD ARGS...  run CMD on the PC's side instead (for example the tests)
# Either way it removes all it made when the program or command ends. A unit is silent while the
# file $KVMLAB_DIR/<ip>.silent exists (KVMLAB_DIR defaults to /tmp/kvmlab).
set -e
cd "$(dirname "$0")/.."
PC=kvmlab-pc
UNITS=kvmlab-units
export KVMLAB_DIR=${KVMLAB_DIR:-/tmp/kvmlab}

down() {
    if [ -f "$KVMLAB_DIR/units.pid" ]; then kill "$(cat "$KVMLAB_DIR/units.pid")" 2>/dev/null || true; fi
    rm -f "$KVMLAB_DIR/units.pid"
    ip netns del $PC 2>/dev/null || true
    ip netns del $UNITS 2>/dev/null || true
}

up() {
    down
    mkdir -p "$KVMLAB_DIR"
    rm -f "$KVMLAB_DIR"/*.silent
    ip netns add $PC
    ip netns add $UNITS
    ip link add kvm-pc0 netns $PC type veth peer name kvm-u0 netns $UNITS
    for ns in $PC $UNITS; do
        ip netns exec $ns sysctl -qw net.ipv6.conf.all.disable_ipv6=1 net.ipv6.conf.default.disable_ipv6=1 || true
        ip -n $ns link set lo up
    done
    ip -n $PC addr add 10.77.0.1/24 dev kvm-pc0
    ip -n $PC addr add 10.77.0.2/24 dev kvm-pc0
    ip -n $PC link set kvm-pc0 up
    ip -n $PC route add 10.78.0.0/24 dev kvm-pc0
    ip -n $PC route add 224.0.0.0/4 dev kvm-pc0
    for a in 10.77.0.11/24 10.77.0.12/24 10.77.0.13/24 10.78.0.21/24; do
        ip -n $UNITS addr add $a dev kvm-u0
    done
    ip -n $UNITS link set kvm-u0 up
    ip -n $UNITS route add 224.0.0.0/4 dev kvm-u0
    ip netns exec $UNITS mono stubs/KvmUnit/bin/Debug/net48/KvmUnit.exe "$KVMLAB_DIR" \
        "10.77.0.11,255.255.255.0,tx,A7.1.0 Build3,02:4B:56:00:00:11" \
        "10.77.0.12,255.255.255.0,rx,A7.1.0 Build3,02:4B:56:00:00:12" \
        "10.77.0.13,255.255.255.0,rx,A6.2.0 Build5,02:4B:56:00:00:13" \
        "10.78.0.21,255.255.255.0,tx,A6.2.0 Build5,02:4B:56:00:00:21" > "$KVMLAB_DIR/units.log" 2>&1 &
    echo $! > "$KVMLAB_DIR/units.pid"
    for i in $(seq 50); do grep -q "units up" "$KVMLAB_DIR/units.log" && return 0; sleep 0.2; done
    cat "$KVMLAB_DIR/units.log"
    return 1
}

dotnet build -nologo -v q stubs/KvmUnit >/dev/null
if [ $# -eq 0 ]; then
    dotnet build -nologo -v q src >/dev/null
    set -- mono src/bin/Debug/net48/KVMoIPSetting.exe
fi
trap down EXIT
up
ip netns exec $PC "$@"
