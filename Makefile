# Builds the program and the wsnmp32 stand-in, starts the local SNMP agent, and tests or runs the program.
export MIBS :=
export LD_LIBRARY_PATH := $(CURDIR)/stubs/wsnmp32

.PHONY: deps agent test run

deps:
	apt-get update
	DEBIAN_FRONTEND=noninteractive apt-get install -y mono-devel libmono-system-windows-forms4.0-cil xvfb xauth snmpd libsnmp-dev

stubs/wsnmp32/libwsnmp32.so: stubs/wsnmp32/wsnmp32.c
	gcc -shared -fPIC -Wall -o $@ $< -lnetsnmp

# Stops any running snmpd, then starts Debian's snmpd on udp 127.0.0.1:161 with the project's config only.
agent:
	pkill -x snmpd && sleep 1; snmpd -C -c stubs/snmpd.conf

test: stubs/wsnmp32/libwsnmp32.so agent
	xvfb-run -a dotnet test tests

run: stubs/wsnmp32/libwsnmp32.so agent
	dotnet build src
	mono src/bin/Debug/net48/VBDNFW2SNMP.exe
