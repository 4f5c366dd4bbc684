#!/usr/bin/env bash
# Builds the tests and runs them under Xvfb, inside a network namespace whose loopback carries
# multicast, so that the UDP tests' datagrams never leave this machine.
set -eu
cd "$(dirname "$0")/.."
dotnet build tests -nologo -v q
NS=mpegts-tests
if ! ip netns list | grep -qw "$NS"; then
  ip netns add "$NS"
  ip netns exec "$NS" ip link set lo up multicast on
  ip netns exec "$NS" ip route add 224.0.0.0/4 dev lo src 127.0.0.1
fi
RUNNER=${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe
ip netns exec "$NS" xvfb-run -a mono "$RUNNER" tests/bin/Debug/net48/MPEGTS.Tests.dll
